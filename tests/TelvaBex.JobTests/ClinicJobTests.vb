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

    Friend ReadOnly Database As String = "JobHosp" & Guid.NewGuid().ToString("N").Substring(0, 8)
    Friend ReadOnly Made As String

    Public Sub New()
        ' The wizard works on the connection settings the company screen keeps (an earlier test may have reloaded them).
        SignedInCompany.ConnectionSettings(SignedInCompany.Ensure())
        Using wizard As New FrmNewCompany()
            ClinicJobTests.Boxes(AddressOf wizard.Show)
            wizard.Controls.Find("TXT_NAME", True).Single().Text = "Clinic job test"
            wizard.Controls.Find("TXT_DATABASE", True).Single().Text = Database
            CType(wizard.Controls.Find("SystemType", True).Single(), DevExpress.XtraEditors.ComboBoxEdit).SelectedIndex = 6
            CType(wizard.Controls.Find("NextButton", True).Single(), Button).PerformClick()
            Made = ClinicJobTests.Boxes(Sub() CType(wizard.Controls.Find("FinishButton", True).Single(), Button).PerformClick())
            If wizard.Visible Then Throw New InvalidOperationException(wizard.Controls.Find("StatusLabel", True).Single().Text & " | " & Made)
        End Using
        SignIn(Database)
    End Sub

    Friend Shared Sub SignIn(database As String)
        Dim settings = CType(GetType(FrmLogin).Assembly.GetType("TelvaBex.My.MySettings", True).GetProperty("Default").GetValue(Nothing), ApplicationSettingsBase)
        settings("Database") = database
        ' The login connects only where the session's connection is closed, as the company screen leaves it on a switch.
        CType(SignedInCompany.Session("OBJ"), SilaDataAccess).SQLconn.Close()
        Using login As New FrmLogin() With {.UseAtomicStartup = True, .ReturnToCompanySelectionOnCancel = True}
            Noting(login, AddressOf login.Show)
            login.Controls.Find("UserNo", True).Single().Text = SignedInCompany.AdminUser
            login.Controls.Find("UserPass", True).Single().Text = SignedInCompany.AdminPassword
            Dim shown = Noting(login, Sub() CType(login.Controls.Find("BtnEnter", True).Single(), Button).PerformClick())
            If login.DialogResult <> DialogResult.OK Then Throw New InvalidOperationException("sign-in: " & String.Join(" | ", shown))
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        SignIn(SignedInCompany.Ensure())
        SqlClient.SqlConnection.ClearAllPools()
        Dim server = "127.0.0.1" & If(Environment.GetEnvironmentVariable("SQLSERVER_PORT") Is Nothing, "", "," & Environment.GetEnvironmentVariable("SQLSERVER_PORT"))
        Using connection As New SqlClient.SqlConnection("Data Source=" & server & ";Initial Catalog=master;User ID=sa;Password=Telva.Local1"),
              drop As New SqlClient.SqlCommand("DELETE A_TelvaBex.dbo.COMPANY WHERE databasename = @Name; IF DB_ID(@Name) IS NOT NULL EXEC(N'DROP DATABASE [' + @Name + N']')", connection)
            drop.Parameters.AddWithValue("@Name", Database)
            connection.Open()
            drop.ExecuteNonQuery()
        End Using
    End Sub
End Class

Public Class ClinicJobTests
    Implements IClassFixture(Of HospitalCompany)

    Private Shared Sub Licence(answer As Func(Of String, Boolean?))
        GetType(FrmMain).Assembly.GetType("TelvaBex.GlobalVariables", True).GetField("ReferenceLicenceAnswer").SetValue(Nothing, answer)
    End Sub

    ''' <summary>Runs act; answers each box it shows (Yes where it asks, else OK; not the bootstrap's progress window) and returns their texts.</summary>
    Friend Shared Function Boxes(act As Action, Optional pick As Func(Of Form, Boolean) = Nothing) As String
        Dim seen As New List(Of String)
        Using closer As New Timer With {.Interval = 100}
            AddHandler closer.Tick, Sub()
                                        For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal AndAlso f.GetType().Name <> "FrmHospitalBootstrapProgress").ToList()
                                            If pick IsNot Nothing AndAlso pick(box) Then Continue For
                                            seen.Add(String.Join(" ", box.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).Where(Function(f) f.FieldType Is GetType(String)).Select(Function(f) f.GetValue(box)).Concat(All(box).Select(Function(c) c.Text)).Where(Function(t) t <> "")))
                                            Dim answer = All(box).OfType(Of Button)().Where(Function(b) b.Text = "Yes" OrElse b.Text = "OK").OrderBy(Function(b) b.Text).LastOrDefault()
                                            If answer IsNot Nothing Then answer.PerformClick() Else box.Close()
                                        Next
                                    End Sub
            closer.Start()
            act()
            Application.DoEvents()
        End Using
        Return String.Join(" | ", seen)
    End Function

    Private Shared Function All(c As Control) As IEnumerable(Of Control)
        Return {c}.Concat(c.Controls.Cast(Of Control)().SelectMany(AddressOf All))
    End Function

    Private Shared Function Click(form As Control, button As String) As String
        Return Boxes(AddressOf CType(Field(form, button), Button).PerformClick)
    End Function

    ''' <summary>Runs handler of the form, which opens one of the program's list pickers, and picks there the row that shows
    ''' text (Nothing: the first row); a picker that never shows it is closed after 20 seconds.</summary>
    Private Shared Sub Picking(form As Control, handler As String, text As String)
        Dim giveUp = Now.AddSeconds(20)
        Boxes(Sub() form.GetType().GetMethod(handler, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(form, {Nothing, Nothing}),
              Function(box)
                  Dim list = TryCast(Member(box, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                  If list Is Nothing OrElse list.Columns.Count = 0 Then Return False
                  Dim row = Enumerable.Range(0, list.RowCount).Where(Function(r) text Is Nothing OrElse list.Columns.Cast(Of DevExpress.XtraGrid.Columns.GridColumn)().Any(Function(c) Convert.ToString(list.GetRowCellValue(r, c)) = text)).DefaultIfEmpty(-1).First()
                  If row < 0 Then Return Now < giveUp
                  list.FocusedRowHandle = row
                  list.SelectRow(row)
                  If box.Controls.Find("BtnPick", True).Any() Then CType(Field(box, "BtnPick"), Button).PerformClick() Else box.GetType().GetMethod("GridView1_KeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(box, {Nothing, Nothing})
                  Return True
              End Function)
    End Sub

    Private Shared Function SignedInMain() As FrmMain
        Licence(Function(tag) If(tag = "إدارة المستشفيات", True, CType(Nothing, Boolean?)))
        Return New FrmMain()
    End Function

    Private Shared Function Open(Of T As Form)(main As FrmMain, bar As String) As T
        Dim item = CType(GetType(FrmMain).GetProperty(bar, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), DevExpress.XtraBars.BarItem)
        Dim shown = Boxes(AddressOf item.PerformClick)
        Dim form = Application.OpenForms.OfType(Of T)().FirstOrDefault()
        If form Is Nothing Then Throw New InvalidOperationException(bar & ": " & shown)
        Return form
    End Function

    Private Shared Sub Key(form As Control, handler As String)
        Boxes(Sub() form.GetType().GetMethod(handler, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(form, {Nothing, New KeyEventArgs(Keys.Enter)}))
    End Sub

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
            Assert.NotEqual(0D, CDec(number))
            Click(card, "BtnNew")
            Field(card, "SickNo").Text = number
            Key(card, "SickNo_KeyDown")
            Assert.Equal("Ahmed Salem Omar Fitouri", Field(card, "SickName").Text)
            Assert.Contains("0912345678", Field(card, "Mobile").Text.Replace("(", "").Replace(")", "").Replace("-", "").Replace(" ", ""))
        Finally
            card.Close()
            Licence(Nothing)
        End Try
    End Sub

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
            ' The list shows him; a double-click loads him back, which it does only with his account (the load joins TblTree).
            Dim list = CType(card.GetType().GetProperty("GridView1", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(card), DevExpress.XtraGrid.Views.Grid.GridView)
            list.FocusedRowHandle = Enumerable.Range(0, list.RowCount).Single(Function(r) CStr(list.GetRowCellValue(r, "DocName")) = "Dr. Huda Mansour")
            Boxes(Sub() card.GetType().GetMethod("GridView_DoubleClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(card, {Nothing, EventArgs.Empty}))
            Assert.Equal("Dr. Huda Mansour", Field(card, "DocName").Text)
            Assert.Equal("Pathology", Field(card, "takhasos").Text)
        Finally
            card.Close()
            Licence(Nothing)
        End Try
    End Sub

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
            Assert.Equal("", Boxes(Sub()
                                       Dim until = Now.AddSeconds(20)
                                       Do While Now < until AndAlso listed().Count = 0
                                           Application.DoEvents()
                                       Loop
                                   End Sub))
            Dim row = listed().Single()
            Assert.Equal("A101", CStr(list.GetRowCellValue(row, "ItemNo")))
            Assert.Equal(2D, CDec(list.GetRowCellValue(row, "RoomCount")))
            Assert.Equal(150D, CDec(list.GetRowCellValue(row, "ItemSar")))
        Finally
            rooms.Close()
            Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub PatientIsAdmittedWithHisDoctorToABedOfARoomMadeOnTheRoomsScreen()
        Dim main = SignedInMain()
        Dim rooms = Open(Of FrmRoom)(main, "BarHospitalRooms")
        Try
            Field(rooms, "ItemName").Text = "Ward B"
            Field(rooms, "ItemSar").Text = "200"
            CType(Field(rooms, "RoomType"), DevExpress.XtraEditors.ComboBoxEdit).SelectedIndex = 1
            Assert.Equal("", Click(rooms, "BtnSave"))
        Finally
            rooms.Close()
        End Try
        Dim card = Open(Of FrmSick)(main, "BarHospitalSick")
        Dim patient As String
        Try
            For Each part In {({"name_1", "Salma"}), ({"name_2", "Ali"}), ({"name_3", "Omar"}), ({"name_4", "Zawi"})}
                Field(card, part(0)).Text = part(1)
            Next
            CType(Field(card, "Sex"), DevExpress.XtraEditors.ComboBoxEdit).SelectedIndex = 1
            CType(Field(card, "ChPrivate"), DevExpress.XtraEditors.CheckEdit).Checked = True
            Field(card, "Mobile").Text = "0923456789"
            Assert.Equal("", Click(card, "BtnSave"))
            patient = Field(card, "SickNo").Text
        Finally
            card.Close()
        End Try
        Dim doctor = Open(Of FrmDoctor)(main, "BarHospitalDoctor")
        Try
            Field(doctor, "DocName").Text = "Dr. Karim Nouri"
            Field(doctor, "takhasos").Text = "Internal medicine"
            Click(doctor, "BtnSave")
        Finally
            doctor.Close()
        End Try
        ' The admission offers only the doctors linked to its department (FrmDocEiada).
        Dim links = Open(Of FrmDocEiada)(main, "BarHospitalDoctorEiada")
        Dim type, department As String
        Try
            Picking(links, "EiadaTypeName_ButtonClick", Nothing)
            Picking(links, "EiadaName_ButtonClick", Nothing)
            type = Field(links, "EiadaTypeName").Text : department = Field(links, "EiadaName").Text
            Picking(links, "btn_add_doc_Click", "Dr. Karim Nouri")
            Assert.Equal("", Click(links, "BtnSave"))
            Dim linked = CType(Member(links, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
            Assert.Contains("Dr. Karim Nouri", Enumerable.Range(0, linked.RowCount).Select(Function(r) CStr(linked.GetRowCellValue(r, "DocName"))))
        Finally
            links.Close()
        End Try
        Dim file = Open(Of FrmSickEwa)(main, "BarHospitalFileEnter")
        Dim admission As String
        Try
            Field(file, "SickNo").Text = patient
            Key(file, "SickNo_KeyDown")
            Picking(file, "EiadaTypeName_ButtonClick", type)
            Picking(file, "EiadaName_ButtonClick", department)
            Picking(file, "DocName_ButtonClick", "Dr. Karim Nouri")
            Picking(file, "ItemName_ButtonClick", "Ward B")
            Assert.Contains("يـجــب إدخـال رقـم الـسـريـر أولاً", Click(file, "BtnSave"))
            Dim bed = CType(Member(file, "bed_no"), DevExpress.XtraEditors.ComboBoxEdit)
            bed.SelectedIndex = 0
            Dim chosen = bed.Text
            Assert.Equal("", Click(file, "BtnSave"))
            admission = Field(file, "EnterNo").Text
            Assert.NotEqual(0D, CDec(admission))
            file.GetType().GetMethod("BtnNew_Click", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(file, {Nothing, Nothing})
            Field(file, "EnterNo").Text = admission
            Key(file, "EnterNo_KeyDown")
            Assert.Equal("Salma Ali Omar Zawi", Field(file, "SickName").Text)
            Assert.Equal("Dr. Karim Nouri", Field(file, "DocName").Text)
            Assert.Equal("Ward B", Field(file, "ItemName").Text)
            Assert.Equal(chosen, bed.Text)
        Finally
            file.Close()
        End Try
        ' His service invoice: the admission's number brings him; a service picked from the department's quick list becomes its line.
        Dim bill = Open(Of FrmSickFatora)(main, "BarHospitalKhedma")
        Try
            Field(bill, "EnterNo").Text = admission
            Key(bill, "EnterNo_KeyDown")
            Assert.Equal("Salma Ali Omar Zawi", Field(bill, "SickName").Text)
            Assert.Contains("يـجــب إخـتـيـار الـفـتـرة أولاً", Click(bill, "BtnSave"))
            CType(Field(bill, "VisitFatra"), DevExpress.XtraEditors.ComboBoxEdit).SelectedIndex = 0
            Picking(bill, "EiadaTypeName_ButtonClick", type)
            Picking(bill, "EiadaName_ButtonClick", department)
            Dim quick = CType(Member(bill, "QuickServiceLookup"), DevExpress.XtraEditors.LookUpEdit)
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
End Class
