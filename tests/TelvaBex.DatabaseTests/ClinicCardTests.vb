' Drives the hospital screens end to end against the fixture's company database: each test opens
' real forms from a signed-in main window, fills controls, presses buttons, and reads labels,
' grids and stored rows back. Modal windows and message boxes go through ClinicTests.Boxes. Within
' hands one window of a chosen type to a callback, while the shared Busy set stops inner handlers
' from answering windows still in use further out. Visited builds the usual clinic starting point
' (a registered patient, a priced and linked doctor, a saved service invoice) and returns the
' clinic's type and name that the doctor card is pointed at. Tests that sign in call
' SalesTests.Licence(Nothing) in a Finally block, and Stored reads single values straight from the
' database through the connection string the constructor builds.
Imports System.Reflection
Imports System.Windows.Forms
Imports TelvaBex

' The doctor's clinic and the lab setup on the hospital company of ClinicTests
' (HospitalCompany), through its own helpers (patient card, doctor-department link, list pickers).
Public Class ClinicCardTests
    Implements IClassFixture(Of HospitalCompany)

    ''' <summary>
    ''' Shared so that the Shared helper Stored can reach it. xUnit builds a new instance for every
    ''' test, so the constructor rewrites this value before each test body runs.
    ''' </summary>
    Private Shared Db As String
    Public Sub New(company As HospitalCompany)
        Db = "Data Source=127.0.0.1" & If(Environment.GetEnvironmentVariable("SQLSERVER_PORT") Is Nothing, "", "," & Environment.GetEnvironmentVariable("SQLSERVER_PORT")) & ";Initial Catalog=" & company.Database & ";User ID=sa;Password=Telva.Local1"
    End Sub

    ''' <summary>
    ''' Presses the named button through Boxes and returns the text Boxes collects. Windows in Busy
    ''' are claimed by returning True, so windows open further out are left alone. Every other box
    ''' is left to Boxes' own answering, which is why callers assert "" where a press must raise no
    ''' message.
    ''' </summary>
    Private Shared Function Click(form As Control, button As String) As String
        Return ClinicTests.Boxes(AddressOf CType(Field(form, button), Button).PerformClick, Function(box) Busy.Contains(box))
    End Function

    ''' <summary>A patient's visit: he is registered, the doctor is carded with a price class and linked to a clinic, and the
    ''' reception's service invoice for him there is saved; returns the clinic's type and name.</summary>
    Private Shared Function Visited(main As FrmMain, doctor As String, names As String(), mobile As String, ByRef patient As String, ByRef visit As String) As String()
        ' Registration comes first because the returned file number is what the invoice's SickNo
        ' field is filled with further down.
        patient = ClinicTests.Registered(main, names, mobile)
        ' The remaining arguments are fixed here, so every visit this helper builds uses the same
        ' ones. The doctor gets his card and class before Linked ties him to a clinic.
        ClinicTests.PricedDoctor(main, doctor, "Internal medicine", "Clinic visits", "5")
        ' unit(0) is the clinic's type and unit(1) its name. Both are picked on the invoice below
        ' and returned, and callers pick unit(1) on the doctor card.
        Dim unit = ClinicTests.Linked(main, doctor)
        Dim bill = SalesTests.Open(Of FrmSickFatora)(main, "BarHospitalKhedma")
        Try
            Field(bill, "SickNo").Text = patient
            ' Typing the number alone does not load the patient, so the KeyDown handler is run
            ' before the period, clinic and doctor are chosen.
            ClinicTests.Key(bill, "SickNo_KeyDown")
            ' Index 0 takes the first entry of the visit-period list, whatever the list holds.
            CType(Field(bill, "VisitFatra"), DevExpress.XtraEditors.ComboBoxEdit).SelectedIndex = 0
            ' The pickers are driven through their ButtonClick handlers with the text to choose.
            ' Clinic type, clinic name and doctor come from Linked and the caller, so the invoice
            ' lands on the same clinic the doctor was linked to.
            ClinicTests.Picking(bill, "EiadaTypeName_ButtonClick", unit(0))
            ClinicTests.Picking(bill, "EiadaName_ButtonClick", unit(1))
            ClinicTests.Picking(bill, "DocName_ButtonClick", doctor)
            Dim quick = CType(Member(bill, "QuickServiceLookup"), DevExpress.XtraEditors.LookUpEdit)
            ' The quick-service lookup takes the ItemID of the first row of its data source.
            ' Rows(0) throws on an empty table, so the company must list at least one service.
            quick.EditValue = CType(quick.Properties.DataSource, DataTable).Rows(0)("ItemID")
            ' The non-public method that moves the lookup's choice onto the invoice is called
            ' directly by reflection, inside Boxes so that any box it raises is answered.
            ClinicTests.Boxes(Sub() bill.GetType().GetMethod("AddQuickServiceFromEditor", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(bill, Nothing))
            ' Saving raises the payment window FrmSadad. The handler claims it only when pressing
            ' its BtnOk raises no message of its own, and the assert needs the save as a whole to
            ' show nothing else.
            Assert.Equal("", ClinicTests.Boxes(AddressOf CType(Field(bill, "BtnSave"), Button).PerformClick,
                                                  Function(box) TypeOf box Is FrmSadad AndAlso ClinicTests.Boxes(AddressOf CType(Field(box, "BtnOk"), Button).PerformClick) = ""))
            ' The invoice number is read before the form closes, because the doctor card later
            ' opens the visit by this number.
            visit = Field(bill, "FatoraID").Text
        Finally
            ' Closing in Finally leaves no invoice form open even when a step above has failed.
            bill.Close()
        End Try
        Return unit
    End Function

    ''' <summary>Closes the card; its question about unsaved changes (the prescription read back is not in its baseline)
    ''' is answered «تجاهل».</summary>
    Private Shared Sub Leave(card As Form)
        ' Close runs inside Boxes so that the card's question about unsaved changes reaches the
        ' handler below instead of blocking the test.
        ClinicTests.Boxes(AddressOf card.Close, Function(box)
                                                      ' The discard button is found by its caption among
                                                      ' every control of the box, not by a field name.
                                                      Dim discard = ClinicTests.All(box).OfType(Of Button)().FirstOrDefault(Function(b) b.Text = "تجاهل")
                                                      ' A box without that button is claimed only when it
                                                      ' is a window in use further out. Otherwise it is
                                                      ' left to Boxes.
                                                      If discard Is Nothing Then Return Busy.Contains(box)
                                                      discard.PerformClick()
                                                      ' Returning True after the click tells Boxes this
                                                      ' box has been dealt with.
                                                      Return True
                                                  End Function)
    End Sub

    <Fact>
    Public Sub DoctorsClinicOpensTheVisitByItsNumberAndSavesTheComplaint()
        ' Each test starts from a fresh signed-in main window, and the Finally below resets the
        ' licence however the test ends.
        Dim main = ClinicTests.SignedInMain()
        Try
            Dim doctor = "Dr. Nadia Saeed"
            Dim patient = "", visit = ""
            ' patient and visit come back by reference: the file number and the invoice number
            ' that the doctor card opens below.
            Dim unit = Visited(main, doctor, New String() {"Khaled", "Faraj", "Omar", "Misrati"}, "0926789012", patient, visit)
            ' My clinic (BarHospitalDoctorCard): the visits list before a doctor is chosen is refused.
            Dim clinicCard = SalesTests.Open(Of FrmDoctorCard)(main, "BarHospitalDoctorCard")
            Try
                ' The card is pointed at the clinic's name first, then at the doctor the visit was
                ' invoiced to.
                ClinicTests.Picking(clinicCard, "EiadaName_ButtonClick", unit(1))
                ClinicTests.Picking(clinicCard, "DocName_ButtonClick", doctor)
                ' A visit number that isn't one first: the screen's message.
                Field(clinicCard, "FatoraID").Text = "987654"
                ' A number with no visit behind it must make the KeyDown handler return a text
                ' containing the not-found message.
                Assert.Contains("المقابلة غير موجودة", ClinicTests.Key(clinicCard, "FatoraID_KeyDown"))
                Field(clinicCard, "FatoraID").Text = visit
                ' The real visit must open with no message at all.
                Assert.Equal("", ClinicTests.Key(clinicCard, "FatoraID_KeyDown"))
                ' patient is a string, so it is converted to Long to compare with the SickNo that
                ' CurrentVisit holds.
                Assert.Equal(CLng(patient), CType(Member(clinicCard, "CurrentVisit"), MedicalVisitContext).SickNo)
                ' The complaint typed in and saved: the visit's encounter is stored.
                Field(clinicCard, "MainComplain").Text = "Headache for three days"
                ' Saving must raise no box.
                Assert.Equal("", Click(clinicCard, "BtnSave"))
                ' An encounter id above zero shows that the save produced a stored encounter for
                ' the visit.
                Assert.True(CLng(Member(clinicCard, "CurrentEncounterID")) > 0)
            Finally
                ' Closed in the inner Finally so that the licence reset in the outer one still
                ' runs after it.
                clinicCard.Close()
            End Try
        Finally
            SalesTests.Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub DoctorsClinicPreviewsTheVisitOfAPatientWithNoBirthDate()
        Dim main = ClinicTests.SignedInMain()
        Try
            Dim doctor = "Dr. Omar Nobirth"
            Dim patient = "", visit = ""
            Dim unit = Visited(main, doctor, New String() {"Salem", "Ali", "Omar", "Tarhouni"}, "0927890123", patient, visit)
            ' His file has no birth date (nor recorded age).
            Stored("UPDATE dbo.TblSick SET BirthDate=NULL, AgeMonths=NULL WHERE SickNo=@p0", CLng(patient))
            Dim clinicCard = SalesTests.Open(Of FrmDoctorCard)(main, "BarHospitalDoctorCard")
            ' Declared outside the Try so that the assert after Leave can still read it.
            Dim age As Object = Nothing
            Try
                ClinicTests.Picking(clinicCard, "EiadaName_ButtonClick", unit(1))
                ClinicTests.Picking(clinicCard, "DocName_ButtonClick", doctor)
                Field(clinicCard, "FatoraID").Text = visit
                ' The visit must open without a message before the print button's MouseDown
                ' handler is called by reflection with a right-button event. The preview then
                ' arrives as a FrmReport held by Within, and its report's "age" parameter is
                ' copied out.
                Assert.Equal("", ClinicTests.Key(clinicCard, "FatoraID_KeyDown"))
                ' «طباعة» right-clicked previews the visit's report, its age left at 0.
                Assert.Equal("", Within(Of FrmReport)(Sub() clinicCard.GetType().GetMethod("BtnPrint_MouseDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(clinicCard, {Nothing, New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0)}),
                    Sub(preview) age = CType(CType(Member(preview, "docViewer"), DevExpress.XtraPrinting.Preview.DocumentViewer).DocumentSource, DevExpress.XtraReports.UI.XtraReport).Parameters("age").Value))
            Finally
                ' The card asks about unsaved changes as it closes, which Leave answers by
                ' discarding.
                Leave(clinicCard)
            End Try
            ' Convert.ToString turns the parameter's 0 into "0". A missing value would give "" and
            ' fail here.
            Assert.Equal("0", Convert.ToString(age))
        Finally
            SalesTests.Licence(Nothing)
        End Try
    End Sub
    <Fact>
    Public Sub DepartmentsServiceInboxOpensTheVisitsServiceWhichIsDocumentedAndCompleted()
        Dim main = ClinicTests.SignedInMain()
        Try
            Dim doctor = "Dr. Yusuf Inbox"
            Dim patient = "", visit = ""
            Dim unit = Visited(main, doctor, New String() {"Mona", "Fathi", "Saad", "Obeidi"}, "0923456780", patient, visit)
            Dim card = SalesTests.Open(Of FrmDoctorCard)(main, "BarHospitalDoctorCard")
            ' Results are gathered in order and compared once at the end, so a failure shows all
            ' three outcomes together.
            Dim seen As New List(Of String)
            Try
                ClinicTests.Picking(card, "EiadaName_ButtonClick", unit(1))
                ClinicTests.Picking(card, "DocName_ButtonClick", doctor)
                ' The department's workspace: its service inbox lists the visit's service, which «فتح» opens to be carried out.
                Within(Of FrmMedicalDepartmentWorkspace)(AddressOf CType(Member(card, "BtnDepartmentWorkspace"), Button).PerformClick,
                    Sub(workspace)
                        ' The inbox is reached as a member of the workspace, and its grid view as
                        ' a member of the inbox.
                        Dim inbox = Member(workspace, "ServiceInbox")
                        Dim orders = Member(inbox, "InboxView")
                        ' The row whose FatoraID equals the visit number is focused, so that
                        ' BtnOpen acts on this visit's service.
                        CType(orders, DevExpress.XtraGrid.Views.Grid.GridView).FocusedRowHandle = Listed(orders, "FatoraID").IndexOf(visit)
                        ' BtnOpen opens FrmMedicalServiceExecution; Within hands it to the
                        ' callback and closes it afterwards.
                        Within(Of FrmMedicalServiceExecution)(AddressOf CType(Member(inbox, "BtnOpen"), Button).PerformClick,
                            Sub(execution)
                                ' Records "True" when the description names the visit's order
                                ' number.
                                seen.Add(Field(execution, "DescriptionLabel").Text.Contains("الطلب: " & visit).ToString())
                                Field(execution, "DocumentationEditor").Text = "Examined; blood pressure normal"
                                ' The value Click returns is not checked here. The status label
                                ' read next shows whether the completion took.
                                Click(execution, "BtnComplete")
                                ' Status and documentation text are read after completing, to show
                                ' the text was kept and the service marked done.
                                seen.Add(Field(execution, "StatusLabel").Text & "|" & Field(execution, "DocumentationEditor").Text)
                            End Sub)
                        ' Completed, it leaves the pending inbox.
                        seen.Add(Listed(orders, "FatoraID").Contains(visit).ToString())
                    End Sub)
            Finally
                Leave(card)
            End Try
            ' The last entry is read after the execution window has closed, from the inbox's own
            ' list.
            Assert.Equal({"True", "Completed|Examined; blood pressure normal", "False"}, seen)
        Finally
            SalesTests.Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub PatientPickerSearchesAFileNumberTypedInArabicDigits()
        ' Staff type file 123 as ١٢٣: the search looks for the file number 123 and the phone digits 123.
        Dim parameters As New List(Of SqlClient.SqlParameter)
        ' The non-public static BuildSearch is called by reflection with the typed text, 0 and the
        ' list it adds its SqlParameters to.
        GetType(FrmPatientPicker).GetMethod("BuildSearch", BindingFlags.Static Or BindingFlags.NonPublic).Invoke(Nothing, {"١٢٣", 0, parameters})
        ' Only @n and @d are compared, in the order they were added. @d carries the digits between
        ' % signs, the form a LIKE pattern takes, so "١٢٣" must become "123" and "%123%".
        Assert.Equal({"123", "%123%"}, parameters.Where(Function(p) p.ParameterName = "@n" OrElse p.ParameterName = "@d").Select(Function(p) Convert.ToString(p.Value)))
    End Sub

    <Fact>
    Public Sub PatientPickerAndTheOpenAdmissionsListFindTheAdmittedPatient()
        Dim main = ClinicTests.SignedInMain()
        Try
            Dim doctor = "Dr. Tarek Ward"
            Dim unit As String() = Nothing
            ' Four hex characters from a new Guid make the room name differ on every run. Admitted
            ' fills unit by reference with the clinic's type and name.
            Dim file = ClinicTests.Admitted(main, "Ward room " & Guid.NewGuid().ToString("N").Substring(0, 4), "150", {"Rami", "Adel", "Salem", "Jadi"}, "0924567801", doctor, unit)
            ' Both numbers are read before the admission form closes, because they are compared
            ' after the later screens have gone.
            Dim patient = Field(file, "SickNo").Text, admission = Field(file, "EnterNo").Text
            file.Close()
            Dim seen As New List(Of String)
            ' My clinic's patient search (FrmPatientPicker) lists the patients registered last; he is picked there.
            Dim card = SalesTests.Open(Of FrmDoctorCard)(main, "BarHospitalDoctorCard")
            Try
                ClinicTests.Picking(card, "EiadaName_ButtonClick", unit(1))
                ' The patient search is driven with the full name he was admitted under.
                ClinicTests.Picking(card, "BtnSearchSick_Click", "Rami Adel Salem Jadi")
                ' The card's SickNo must then show the picked patient's file number.
                seen.Add(Field(card, "SickNo").Text)
            Finally
                Leave(card)
            End Try
            ' The operation screen's patient search (BarHospitalAmalya → FrmMedicalAdmissions) lists the open admissions; his,
            ' opened there, loads his file on the screen.
            Dim op = SalesTests.Open(Of FrmAlamalyat)(main, "BarHospitalAmalya")
            Try
                ' Within's own result is the second entry in seen, and it must be "" for no other
                ' box to have shown.
                seen.Add(Within(Of FrmMedicalAdmissions)(AddressOf CType(Field(op, "BtnSearchSick"), Button).PerformClick,
                    Sub(list)
                        Dim rows = Member(list, "AdmissionsView")
                        ' The admission is found by its EnterNo in the list's grid before BtnOpen
                        ' is pressed on it.
                        CType(rows, DevExpress.XtraGrid.Views.Grid.GridView).FocusedRowHandle = Listed(rows, "EnterNo").IndexOf(admission)
                        CType(Member(list, "BtnOpen"), Button).PerformClick()
                    End Sub))
                ' Read after the list has closed, from the operation screen's own fields.
                seen.Add(Field(op, "EnterNo").Text & "/" & Field(op, "SickNo").Text & "/" & Field(op, "SickName").Text)
            Finally
                op.Close()
            End Try
            ' Expected: the picked file number, Within's "" and the admission/patient/name line
            ' the operation screen shows.
            Assert.Equal({patient, "", admission & "/" & patient & "/Rami Adel Salem Jadi"}, seen)
        Finally
            SalesTests.Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub DoctorsClinicOpenAdmissionsTabOpensTheAdmittedPatientsFile()
        Dim main = ClinicTests.SignedInMain()
        Try
            Dim unit As String() = Nothing
            ' unit is filled by Admitted, and its clinic name is picked on the card below.
            Dim file = ClinicTests.Admitted(main, "Tab room " & Guid.NewGuid().ToString("N").Substring(0, 4), "140", {"Huda", "Ali", "Omar", "Zawi"}, "0925678013", "Dr. Salwa Ward", unit)
            Dim patient = Field(file, "SickNo").Text, admission = Field(file, "EnterNo").Text
            file.Close()
            Dim seen As New List(Of String)
            ' My clinic's worklist, its open-admissions tab in the department: his admission is listed, «فتح المريض» opens his file.
            Dim card = SalesTests.Open(Of FrmDoctorCard)(main, "BarHospitalDoctorCard")
            Try
                ClinicTests.Picking(card, "EiadaName_ButtonClick", unit(1))
                ' The open-admissions tab is selected before its grid is used, so that the grid
                ' shows this department's open admissions.
                CType(Member(card, "WorklistTabs"), DevExpress.XtraTab.XtraTabControl).SelectedTabPage = CType(Member(card, "TabOpenAdmissions"), DevExpress.XtraTab.XtraTabPage)
                Dim rows = Member(card, "AdmissionView")
                ' The admission's row is focused by EnterNo, because BtnWorklistOpen acts on the
                ' focused row.
                CType(rows, DevExpress.XtraGrid.Views.Grid.GridView).FocusedRowHandle = Listed(rows, "EnterNo").IndexOf(admission)
                ' "" means opening the admission raised no message.
                seen.Add(Click(card, "BtnWorklistOpen"))
                Dim visit = CType(Member(card, "CurrentVisit"), MedicalVisitContext)
                ' CurrentVisit must carry both the file and the admission number, and the card's
                ' SickNo field must match the file.
                seen.Add(visit.SickNo & "/" & visit.EnterNo & "/" & Field(card, "SickNo").Text)
            Finally
                Leave(card)
            End Try
            Assert.Equal({"", patient & "/" & admission & "/" & patient}, seen)
        Finally
            SalesTests.Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub ServiceExecutionCancelsTheVisitsServiceOnlyWithATypedReason()
        Dim main = ClinicTests.SignedInMain()
        Try
            Dim doctor = "Dr. Hana Cancel"
            Dim patient = "", visit = ""
            Dim unit = Visited(main, doctor, New String() {"Laila", "Saleh", "Musa", "Fituri"}, "0923456781", patient, visit)
            Dim card = SalesTests.Open(Of FrmDoctorCard)(main, "BarHospitalDoctorCard")
            Dim seen As New List(Of String)
            Try
                ' The card is pointed at the same clinic and doctor as the visit, so that its
                ' department workspace lists this visit's service.
                ClinicTests.Picking(card, "EiadaName_ButtonClick", unit(1))
                ClinicTests.Picking(card, "DocName_ButtonClick", doctor)
                Within(Of FrmMedicalDepartmentWorkspace)(AddressOf CType(Member(card, "BtnDepartmentWorkspace"), Button).PerformClick,
                    Sub(workspace)
                        Dim inbox = Member(workspace, "ServiceInbox")
                        Dim orders = Member(inbox, "InboxView")
                        ' The visit's service is focused by its FatoraID before the inbox's
                        ' BtnOpen is pressed.
                        CType(orders, DevExpress.XtraGrid.Views.Grid.GridView).FocusedRowHandle = Listed(orders, "FatoraID").IndexOf(visit)
                        Within(Of FrmMedicalServiceExecution)(AddressOf CType(Member(inbox, "BtnOpen"), Button).PerformClick,
                            Sub(execution)
                                ' «إلغاء» asks for the reason: left blank, nothing is cancelled; typed, the service is cancelled.
                                seen.Add(Click(execution, "BtnCancel").Contains("CancelReason") & "|" & Field(execution, "StatusLabel").Text)
                                ' The first press above went through Click, which left the reason
                                ' box to Boxes, so it returned text containing "CancelReason" with
                                ' the status still pending. This second press fills every TextBox
                                ' in the box before leaving it to Boxes, so the cancel goes
                                ' through with a reason.
                                ClinicTests.Boxes(AddressOf CType(Field(execution, "BtnCancel"), Button).PerformClick,
                                    Function(box)
                                        ' Windows in use further out are claimed and left
                                        ' untouched.
                                        If Busy.Contains(box) Then Return True
                                        For Each reason In ClinicTests.All(box).OfType(Of TextBox)()
                                            reason.Text = "Patient left before the service"
                                        Next
                                        ' Returning False after filling the reason leaves the box
                                        ' for Boxes to answer.
                                        Return False
                                    End Function)
                                ' Read after the second press, to show the status changed only
                                ' once a reason was typed.
                                seen.Add(Field(execution, "StatusLabel").Text)
                            End Sub)
                        ' Read after the execution window closes: a cancelled service must no
                        ' longer be listed in the inbox.
                        seen.Add(Listed(orders, "FatoraID").Contains(visit).ToString())
                    End Sub)
            Finally
                Leave(card)
            End Try
            ' The box asks for the reason; blank, the service stays pending; with a reason it is cancelled and leaves the inbox.
            Assert.Equal({"True|Pending", "Cancelled", "False"}, seen)
        Finally
            SalesTests.Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub DoctorsClinicWritesTwoMedicinesOnTheVisitsPrescriptionThatTheCardShows()
        Dim main = ClinicTests.SignedInMain()
        Try
            Dim doctor = "Dr. Hana Tarhouni"
            Dim patient = "", visit = ""
            Dim unit = Visited(main, doctor, New String() {"Salma", "Ali", "Hadi", "Zawi"}, "0927890123", patient, visit)
            Dim clinicCard = SalesTests.Open(Of FrmDoctorCard)(main, "BarHospitalDoctorCard")
            Try
                ClinicTests.Picking(clinicCard, "EiadaName_ButtonClick", unit(1))
                ClinicTests.Picking(clinicCard, "DocName_ButtonClick", doctor)
                Field(clinicCard, "FatoraID").Text = visit
                Assert.Equal("", ClinicTests.Key(clinicCard, "FatoraID_KeyDown"))
                ' The visit's prescription (الوصفة): each medicine is added to the names list and picked there (adding
                ' with no name first: the list's line), then its dose, route, frequency and duration are typed in.
                Dim seen As New List(Of String)
                ' Each entry is name, dose, route, frequency and duration. Index 0 goes into the
                ' names list and indexes 1 to 4 into the prescription line's cells.
                Dim medicines = {({"Amoxicillin 500 mg", "1 capsule", "Oral", "Every 8 hours", "7 days"}),
                                 ({"Paracetamol 500 mg", "2 tablets", "Oral", "When needed", "3 days"})}
                ' The whole prescription window, from opening to its closing by Within, must raise
                ' no other box.
                Assert.Equal("", Within(Of FrmPrescription)(AddressOf CType(Field(clinicCard, "btn_prescription"), Button).PerformClick,
                    Sub(prescription)
                        Dim lines = CType(Member(prescription, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                        For Each medicine In medicines
                            ' The names list FrmSearchListEditor is opened afresh for each
                            ' medicine through BtnAddMedicines.
                            Within(Of FrmSearchListEditor)(AddressOf CType(Field(prescription, "BtnAddMedicines"), Button).PerformClick,
                                Sub(names)
                                    ' Only on the first pass, while seen is still empty, is BtnAdd
                                    ' pressed with an empty search box. This captures the screen's
                                    ' line and keeps it first in seen.
                                    If seen.Count = 0 Then
                                        Click(names, "BtnAdd")
                                        seen.Add(Field(names, "StatusLabel").Text)
                                    End If
                                    ' The name is typed and added, then located in the list's
                                    ' "name" column and picked. LocateByValue gives the row handle
                                    ' of the first match.
                                    Field(names, "SearchText").Text = medicine(0)
                                    Click(names, "BtnAdd")
                                    Dim list = CType(Member(names, "View"), DevExpress.XtraGrid.Views.Grid.GridView)
                                    list.FocusedRowHandle = list.LocateByValue("name", medicine(0))
                                    Click(names, "BtnPick")
                                End Sub)
                            ' CloseEditor ends any open cell edit before the line's cells are set.
                            lines.CloseEditor()
                            ' The medicine just picked is taken to be the last row of the
                            ' prescription grid.
                            Dim row = lines.RowCount - 1
                            ' Select with an index pairs each column with the entry after it: Dose
                            ' with medicine(1), Route with (2), Frquency with (3) and Duration
                            ' with (4). For Amoxicillin, Route gets "Oral".
                            For Each cell In {"Dose", "Route", "Frquency", "Duration"}.Select(Function(c, i) (c, medicine(i + 1)))
                                lines.SetRowCellValue(row, cell.Item1, cell.Item2)
                            Next
                        Next
                        ' The value Click returns and the status text are joined. With no box
                        ' shown, only the save line remains.
                        seen.Add(Click(prescription, "BtnSave") & Field(prescription, "StatusLabel").Text)
                    End Sub))
                ' The card's prescription shows both lines, read back from the visit's saved prescription.
                seen.Add(Field(clinicCard, "Prescription").Text)
                ' The card's text must be "Rx:" and a line break, then each medicine's five
                ' entries joined by four spaces and ended by CRLF, e.g. "Amoxicillin 500 mg    1
                ' capsule    Oral    Every 8 hours    7 days".
                Assert.Equal({"اكتب اسم دواء خارج المخزون الجديد في خانة البحث ثم «إضافة».", "حُفظت الوصفة.",
                              "Rx:" & vbCrLf & String.Concat(medicines.Select(Function(m) String.Join("    ", m) & vbCrLf))}, seen)
            Finally
                Leave(clinicCard)
            End Try
        Finally
            SalesTests.Licence(Nothing)
        End Try
    End Sub

    ''' <summary>Right-clicks the editor as the user does and gives the item of its shortcut menu with that caption.</summary>
    Private Shared Function MenuItem(editor As DevExpress.XtraEditors.TextEdit, caption As String) As ToolStripItem
        ' OnMouseUp is protected on Control, so it is reached by reflection on Control's own type.
        ' Raising it on the editor's MaskBox with the right button at (5,5) makes the editor show
        ' its shortcut menu.
        GetType(Control).GetMethod("OnMouseUp", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(editor.MaskBox, {New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0)})
        ' ToolStripManager keeps its tool strips in a non-public static field of weak references.
        ' Reading it finds the menu without knowing which field of the card holds it.
        Dim strips = CType(GetType(ToolStripManager).GetField("toolstrips", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing), IEnumerable(Of WeakReference))
        ' Only visible ContextMenuStrips are searched. First throws when no item has that caption,
        ' so a missing menu entry fails the test here.
        Return strips.Select(Function(w) TryCast(w.Target, ContextMenuStrip)).Where(Function(m) m IsNot Nothing AndAlso m.Visible).SelectMany(Function(m) m.Items.Cast(Of ToolStripItem)()).First(Function(i) i.Text = caption)
    End Function

    <Fact>
    Public Sub DoctorsClinicSavesTheComplaintAsASuggestionThatItsSuggestionSearchLists()
        Dim main = ClinicTests.SignedInMain()
        Try
            Dim doctor = "Dr. Rami Sharif"
            Dim patient = "", visit = ""
            Dim unit = Visited(main, doctor, New String() {"Hamza", "Adel", "Omar", "Sharif"}, "0925671234", patient, visit)
            Dim clinicCard = SalesTests.Open(Of FrmDoctorCard)(main, "BarHospitalDoctorCard")
            Dim saved = "", rows As New List(Of String)
            Try
                ClinicTests.Picking(clinicCard, "EiadaName_ButtonClick", unit(1))
                ClinicTests.Picking(clinicCard, "DocName_ButtonClick", doctor)
                Field(clinicCard, "FatoraID").Text = visit
                Assert.Equal("", ClinicTests.Key(clinicCard, "FatoraID_KeyDown"))
                ' The complaint's shortcut menu adds its text to the suggestions; its «اختيار اقتراح» lists it as a template.
                Dim complaint = CType(Field(clinicCard, "MainComplain"), DevExpress.XtraEditors.TextEdit)
                complaint.Text = "Dull headache since the morning"
                ' The add item is clicked inside Boxes, so the confirmation box's text comes back
                ' into saved.
                saved = ClinicTests.Boxes(AddressOf MenuItem(complaint, "إضافة إلى الاقتراحات: Chief complaint").PerformClick)
                ' The picker item opens FrmMedicalTextSuggestionSearch. Its grid's SourceType and
                ' TemplateText columns are zipped row by row into "type|text" strings.
                Within(Of FrmMedicalTextSuggestionSearch)(AddressOf MenuItem(complaint, "اختيار اقتراح: Chief complaint").PerformClick,
                    Sub(search) rows = Listed(Member(search, "GridView1"), "SourceType").Zip(Listed(Member(search, "GridView1"), "TemplateText"), Function(a, b) a & "|" & b).ToList())
            Finally
                Leave(clinicCard)
            End Try
            Assert.Contains("تمت إضافة الاقتراح", saved)
            ' Exactly one row is expected: the complaint just added, listed as a template.
            Assert.Equal({"Template|Dull headache since the morning"}, rows)
        Finally
            SalesTests.Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub DoctorsClinicLetsTheDoctorsOwnUserWriteADischargeSheetThatReadsBack()
        Dim main = ClinicTests.SignedInMain()
        ' The company name is read through reflection from the application's My.MySettings
        ' Default, so the Finally block can sign back in to the same company.
        Dim company = CStr(CType(GetType(FrmLogin).Assembly.GetType("TelvaBex.My.MySettings", True).GetProperty("Default").GetValue(Nothing), Configuration.ApplicationSettingsBase)("Database"))
        Dim seen As New List(Of String)
        Try
            Dim doctor = "Dr. Faten Bakkar"
            Dim patient = "", visit = ""
            Dim unit = Visited(main, doctor, New String() {"Mona", "Saleh", "Ali", "Gharyani"}, "0928901234", patient, visit)
            ' The users screen: a user in the admin group, marked a doctor (first without his doctor: the screen's message),
            ' then linked to him.
            Dim userNo As String
            ' FrmUser is created directly and shown through Boxes. Using disposes it even when an
            ' assert inside fails.
            Using card As New FrmUser()
                ClinicTests.Boxes(AddressOf card.Show)
                ' A random suffix keeps the user name different on every run.
                Field(card, "UserName").Text = "faten" & Guid.NewGuid().ToString("N").Substring(0, 4)
                Field(card, "UserPassword").Text = "22"
                ' The group picker is driven with "1".
                ClinicTests.Picking(card, "GroupNo_ButtonClick", "1")
                ' The doctor fields sit on the defaults page.
                CType(Member(card, "UserCardTabs"), DevExpress.XtraTab.XtraTabControl).SelectedTabPage = CType(Member(card, "UserDefaultsPage"), DevExpress.XtraTab.XtraTabPage)
                CType(Field(card, "IsDoctor"), DevExpress.XtraEditors.ToggleSwitch).IsOn = True
                ' Saving with IsDoctor on but no doctor picked must return the screen's message,
                ' which becomes seen(0). The second save, after the doctor is picked, must return
                ' "".
                seen.Add(Click(card, "BtnSave"))
                ClinicTests.Picking(card, "DocName_ButtonClick", doctor)
                seen.Add(Click(card, "BtnSave"))
                userNo = Field(card, "UserNo").Text
                card.Close()
                ' The new user's number must be above 1, and the failure text lists seen so the
                ' two saves' messages show.
                Assert.True(Val(userNo) > 1, String.Join(" | ", seen))
            End Using
            ' Signed in as him: his clinic, the visit, the patient's file → clinical forms; a new discharge sheet filled and saved.
            HospitalCompany.SignIn(company, userNo, "22")
            main = ClinicTests.SignedInMain()
            ' Each pair is an editor key of the discharge sheet and the text typed into it.
            Dim values = {("Diagnosis", "Community-acquired pneumonia"), ("Treatment", "Amoxicillin for seven days")}
            Dim clinicCard = SalesTests.Open(Of FrmDoctorCard)(main, "BarHospitalDoctorCard")
            Try
                ClinicTests.Picking(clinicCard, "EiadaName_ButtonClick", unit(1))
                ClinicTests.Picking(clinicCard, "DocName_ButtonClick", doctor)
                Field(clinicCard, "FatoraID").Text = visit
                seen.Add(ClinicTests.Key(clinicCard, "FatoraID_KeyDown"))
                ' Checking ViewHistoryButton brings up the patient file panel whose BtnForms opens
                ' the clinical forms.
                CType(Member(clinicCard, "ViewHistoryButton"), DevExpress.XtraEditors.CheckButton).Checked = True
                Dim file = Member(clinicCard, "PatientFile")
                seen.Add(Within(Of FrmPatientClinicalForm)(AddressOf CType(Member(file, "BtnForms"), DevExpress.XtraEditors.SimpleButton).PerformClick,
                    Sub(forms)
                        Dim host = Member(forms, "FormsHost")
                        ' The host's editors dictionary is keyed by form kind. Its DischargeSheet
                        ' entry maps field keys to the controls that edit them.
                        Dim editors = CType(CType(Member(host, "editors"), System.Collections.IDictionary)(PatientClinicalFormKind.DischargeSheet), Dictionary(Of String, Control))
                        ' Records whether the signed-in doctor-user may start a new sheet.
                        seen.Add(CType(Member(host, "BtnNew"), Control).Enabled.ToString())
                        ' New and Save are pressed through Boxes with a Busy-only handler, so any
                        ' message they raise is returned into seen.
                        seen.Add(ClinicTests.Boxes(AddressOf CType(Member(host, "BtnNew"), DevExpress.XtraEditors.SimpleButton).PerformClick, Function(box) Busy.Contains(box)))
                        For Each v In values
                            editors(v.Item1).Text = v.Item2
                        Next
                        seen.Add(ClinicTests.Boxes(AddressOf CType(Member(host, "BtnSave"), DevExpress.XtraEditors.SimpleButton).PerformClick, Function(box) Busy.Contains(box)))
                        ' Read back: the save reloads the sheet from the store into the editors; the patient's list holds it.
                        seen.Add(CType(Member(host, "InstancesView"), DevExpress.XtraGrid.Views.Grid.GridView).RowCount.ToString())
                        ' InstancesView must list one sheet. The diagnosis editor is then cleared
                        ' and the selected instance reopened, so both values must come back from
                        ' the store rather than from what was left in the editors.
                        editors(values(0).Item1).Text = ""
                        host.GetType().GetMethod("OpenSelectedInstance", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(host, Nothing)
                        seen.AddRange(values.Select(Function(v) editors(v.Item1).Text))
                    End Sub))
            Finally
                Leave(clinicCard)
            End Try
        Finally
            ' Signs in again with the company alone in Finally, so the tests after this one don't
            ' run as the new user.
            HospitalCompany.SignIn(company)
            SalesTests.Licence(Nothing)
        End Try
        ' Marked a doctor without his doctor: the users screen's message; as him, «جديد» is open to him, the sheet saved and read back.
        Assert.True(seen.Count = 10 AndAlso seen(0).Contains("الـرجـاء الـتأكـد مـن إخـتـيـار اسم الـطبيـب"), String.Join(" ¦ ", seen))
        ' After seen(0), expected: the second save, the visit's KeyDown, BtnNew enabled, the new
        ' and save presses, one listed sheet, the two values read back, and Within's own "".
        Assert.Equal({"", "", "True", "", "", "1", "Community-acquired pneumonia", "Amoxicillin for seven days", ""}, seen.Skip(1))
    End Sub

    <Fact>
    Public Sub DoctorsClinicShowsTheMedicalDatabaseReadinessInItsDiagnostics()
        Dim main = ClinicTests.SignedInMain()
        Dim clinicCard = SalesTests.Open(Of FrmDoctorCard)(main, "BarHospitalDoctorCard")
        Try
            ' The card's menu «تفاصيل جاهزية قاعدة البيانات» → FrmMedicalDiagnostics with the encounters' readiness.
            Dim summary = ""
            ' MenuSchemaDetails is a bar item on the card. Its click opens FrmMedicalDiagnostics,
            ' whose summary label is copied out before Within closes it.
            Assert.Equal("", Within(Of FrmMedicalDiagnostics)(AddressOf CType(Member(clinicCard, "MenuSchemaDetails"), DevExpress.XtraBars.BarItem).PerformClick,
                Sub(details) summary = CType(Member(details, "SummaryLabel"), Control).Text))
            Assert.Equal("قاعدة البيانات الطبية جاهزة.", summary)
            ' The card's separate BtnSchemaDetails must be hidden in this state.
            Assert.False(CType(Member(clinicCard, "BtnSchemaDetails"), Control).Visible)
        Finally
            clinicCard.Close()
            SalesTests.Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub SettingsMedicalSetupFindsTheHospitalCompanySetUpAlready()
        Dim main = ClinicTests.SignedInMain()
        Dim screen = SalesTests.Open(Of FrmSetting)(main, "BarSetting")
        Try
            ' «الدليل الطبي» on the shared settings of a hospital company: its check runs behind FrmHospitalBootstrapProgress and
            ' finds the full catalogue the company was made with.
            Dim button = CType(Member(screen, "BtnHospitalBootstrap"), DevExpress.XtraEditors.SimpleButton)
            ' The button must be shown and usable on this company's settings screen before it is
            ' pressed.
            Assert.True(button.Visible AndAlso button.Enabled)
            ' Collects the text of every box the check shows while it runs.
            Dim shown = ClinicTests.Boxes(AddressOf button.PerformClick)
            Assert.Contains("الإعداد المطلوب مطبق بالفعل.", shown)
            ' Both lines must appear somewhere in the collected text.
            Assert.Contains("إجمالي الدليل الكامل: 36 قسماً و1640 بنداً.", shown)
        Finally
            screen.Close()
            SalesTests.Licence(Nothing)
        End Try
    End Sub

    ''' <summary>Lets the screen's background work run until done holds (at most 30 seconds).</summary>
    Private Shared Sub Awaited(done As Func(Of Boolean))
        ' Sets the deadline once, so the loop stops after 30 seconds even if done never holds.
        ' Callers then fail on the asserts that follow, not here.
        Dim giveUp = Now.AddSeconds(30)
        Do Until done() OrElse Now > giveUp
            ' DoEvents pumps the window messages, so completions raised on the UI thread can run
            ' while the test waits. The 20 ms sleep keeps the loop from spinning.
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    <Fact>
    Public Sub LabDevicesCentreAddsAnAnalyserToTheServicesLabThatItsDeviceListShows()
        Dim main = ClinicTests.SignedInMain()
        ' The device name gets a random suffix, so the device-list check below finds only the
        ' device added in this run.
        Dim device = "Mindray BC-30s " & Guid.NewGuid().ToString("N").Substring(0, 4)
        Dim seen As New List(Of String)
        ' BarHospitalLabDevice is a non-public property of FrmMain, read by reflection. Pressing
        ' its bar item opens FrmLabTemplateMap.
        Try
            ' The lab setup (BarHospitalLabDevice) on a lab service, «أجهزة التحاليل» → FrmLabDeviceCenter on its lab.
            seen.Add(Within(Of FrmLabTemplateMap)(AddressOf CType(GetType(FrmMain).GetProperty("BarHospitalLabDevice", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), DevExpress.XtraBars.BarItem).PerformClick,
                Sub(map)
                    Dim services = CType(Member(map, "ServiceSelector"), DevExpress.XtraEditors.SearchLookUpEdit)
                    ' The first service of the selector's data source is chosen, so that the
                    ' device centre opens on a lab.
                    services.EditValue = CType(services.Properties.DataSource, DataTable).Rows(0)("ItemID")
                    seen.Add(Within(Of FrmLabDeviceCenter)(AddressOf CType(Member(map, "MenuDevices"), ToolStripMenuItem).PerformClick,
                        Sub(center)
                            Dim status = Field(center, "StatusLabel")
                            Dim add = CType(Member(center, "BtnAddInstrument"), DevExpress.XtraEditors.SimpleButton)
                            ' The centre loads in the background and enables its add button once
                            ' ready, so the test waits for that before pressing anything.
                            Awaited(Function() add.Enabled)
                            ' A new instrument is started with its name left empty, so the add
                            ' below meets the screen's check.
                            CType(Member(center, "BtnNewInstrument"), DevExpress.XtraEditors.SimpleButton).PerformClick()
                            ' Added without a name first: the screen's line.
                            add.PerformClick()
                            ' Waits until the add has finished before reading its status line.
                            Awaited(Function() add.Enabled)
                            seen.Add(status.Text)
                            Field(center, "NewDeviceName").Text = device
                            Field(center, "NewDeviceModel").Text = "Mindray"
                            add.PerformClick()
                            ' Waits for the add to finish and for the status to differ from the
                            ' last line recorded, so the old message is not read twice.
                            Awaited(Function() add.Enabled AndAlso status.Text <> seen.Last())
                            seen.Add(status.Text)
                            Dim listed = CType(CType(Member(center, "InstrumentSelector"), DevExpress.XtraEditors.LookUpEdit).Properties.DataSource, DataTable)
                            ' Keeps only names equal to this run's device, so the joined text is
                            ' exactly the device name when it is listed once.
                            seen.Add(String.Join(" | ", listed.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("InstrumentName"))).Where(Function(n) n = device)))
                        End Sub))
                End Sub))
        Finally
            SalesTests.Licence(Nothing)
        End Try
        ' Added without a name: the screen's line; added: its line, the device listed.
        Assert.Equal({"تعذر إضافة الجهاز: اكتب اسم الجهاز.", device, "", ""}, {seen(0), seen(2), seen(3), seen(4)})
        ' seen(1) only starts with the added message, because its remaining text is not fixed
        ' here.
        Assert.StartsWith("أُضيف الجهاز", seen(1))
    End Sub

    <Fact>
    Public Sub LabDeviceInboxOfTheLabDepartmentHasNothingWaitingWithoutADevice()
        Dim main = ClinicTests.SignedInMain()
        Dim worklist = SalesTests.Open(Of FrmLabWorklist)(main, "BarHospitalLabResult")
        Dim seen As New List(Of String)
        Try
            ' The non-public DepartmentKey handler is called with an Enter key. The department
            ' search box it opens is answered by focusing the first child of the first tree node
            ' and pressing BtnSelect.
            ClinicTests.Boxes(Sub() worklist.GetType().GetMethod("DepartmentKey", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(worklist, {Nothing, New KeyEventArgs(Keys.Enter)}),
                  Function(box)
                      ' Boxes other than the department search are left to Boxes.
                      If Not TypeOf box Is FrmMedicalDepartmentSearch Then Return False
                      Dim tree = CType(Member(box, "DepartmentTree"), DevExpress.XtraTreeList.TreeList)
                      tree.FocusedNode = tree.Nodes(0).Nodes(0)
                      Click(box, "BtnSelect")
                      Return True
                  End Function)
            ' «وارد الجهاز»: the lab's messages from its analysers; none has come (no device here).
            seen.Add(Within(Of FrmLabDeviceInbox)(AddressOf CType(Member(worklist, "BtnDevices"), DevExpress.XtraEditors.SimpleButton).PerformClick,
                Sub(inbox)
                    Dim status = Field(inbox, "StatusLabel")
                    ' Waits for any of the three status beginnings, so the test stops waiting on
                    ' whichever way the load ends.
                    Awaited(Function() status.Text.StartsWith("لا شيء") OrElse status.Text.StartsWith("تعذر") OrElse status.Text.StartsWith("رسائل"))
                    seen.Add(status.Text)
                    ' With no device, the messages grid must be empty.
                    seen.Add(CType(Member(inbox, "MessagesView"), DevExpress.XtraGrid.Views.Grid.GridView).RowCount.ToString())
                End Sub))
        Finally
            worklist.Close()
            SalesTests.Licence(Nothing)
        End Try
        ' Checked first on its own so that a failure prints all of seen. The next assert then pins
        ' the exact line, the row count and Within's "".
        Assert.True(seen(0).StartsWith("لا شيء"), String.Join(" | ", seen))
        Assert.Equal({"لا شيء ينتظرك من الأجهزة: كل الرسائل وصلت إلى مرضاها.", "0", ""}, seen)
    End Sub

    <Fact>
    Public Sub LabToLabSettingsSavedFromTheLabSetupReadBackWhenOpenedAgain()
        Dim main = ClinicTests.SignedInMain()
        Dim seen As New List(Of String)
        Try
            ' Lab setup (BarHospitalLabDevice) → Advanced → «إعدادات Lab to Lab»: billing on the second price saved (no journal,
            ' so no lab case posts one), then opened again and read back.
            seen.Add(Within(Of FrmLabTemplateMap)(AddressOf CType(GetType(FrmMain).GetProperty("BarHospitalLabDevice", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), DevExpress.XtraBars.BarItem).PerformClick,
                Sub(map)
                    ' The first pass sets and saves the values, and the second opens the settings
                    ' anew and reads them back.
                    For Each save In {True, False}
                        seen.Add(Within(Of FrmLabExternalSettings)(AddressOf CType(Member(map, "MenuExternalSettings"), ToolStripMenuItem).PerformClick,
                            Sub(settings)
                                Dim price = CType(Member(settings, "PriceEditor"), DevExpress.XtraEditors.ImageComboBoxEdit)
                                If save Then
                                    CType(Member(settings, "BillingEditor"), DevExpress.XtraEditors.CheckEdit).Checked = True
                                    ' Index 2 of the price list is chosen, the entry the test
                                    ' reads back as "2".
                                    price.SelectedIndex = 2
                                    seen.Add(Click(settings, "BtnSave"))
                                Else
                                    ' Reads back the billing check, the price index and the hint
                                    ' line in one string.
                                    seen.Add(CType(Member(settings, "BillingEditor"), DevExpress.XtraEditors.CheckEdit).Checked & " " & price.SelectedIndex & " " & Field(settings, "HintLabel").Text)
                                End If
                            End Sub))
                    Next
                End Sub))
        Finally
            SalesTests.Licence(Nothing)
        End Try
        ' Expected: the save's "", the first Within's "", the read line, the second Within's ""
        ' and the map's "".
        Assert.Equal({"", "", "True 2 لا يُرحَّل أي قيد لحالات Lab to Lab (الوضع الافتراضي).", "", ""}, seen)
    End Sub

    ''' <summary>Runs act; the modal window of type T it opens is handed to use once and closed after; other boxes are answered.</summary>
    Private Shared ReadOnly Busy As New HashSet(Of Form)

    ''' <summary>Runs act; the modal window of type T it opens is handed to use once and closed after; other boxes are answered
    ''' (not the windows already in use further out).</summary>
    Friend Shared Function Within(Of T As Form)(act As Action, use As Action(Of T)) As String
        ' used makes the callback run at most once, even if another window of type T appears
        ' during act.
        Dim used = False
        Return ClinicTests.Boxes(act, Function(box)
                                             ' Windows already in use further out are claimed so
                                             ' that they stay untouched.
                                             If Busy.Contains(box) Then Return True
                                             ' Windows of another type, or a second window of type
                                             ' T, are left to Boxes.
                                             If Not TypeOf box Is T OrElse used Then Return False
                                             used = True
                                             ' Marking the window Busy before use runs keeps
                                             ' nested handlers from answering it while the
                                             ' callback works on it.
                                             Busy.Add(box)
                                             Try
                                                 use(CType(box, T))
                                             Finally
                                                 ' Busy is cleared before the close, so the close's
                                                 ' own boxes can reach Boxes, while windows still
                                                 ' held further out stay claimed.
                                                 Busy.Remove(box)
                                                 ClinicTests.Boxes(AddressOf box.Close, Function(other) Busy.Contains(other))
                                             End Try
                                             ' True tells Boxes this window has been dealt with.
                                             Return True
                                         End Function)
    End Function

    Private Shared Function Listed(view As Object, column As String) As List(Of String)
        Dim grid = CType(view, DevExpress.XtraGrid.Views.Grid.GridView)
        ' Reads every row of the column as a string. Convert.ToString turns Nothing or DBNull into
        ' "", and an empty grid gives an empty list.
        Return Enumerable.Range(0, grid.RowCount).Select(Function(r) Convert.ToString(grid.GetRowCellValue(r, column))).ToList()
    End Function

    <Fact>
    Public Sub LabSetupSavesTubeTypesReportGroupsAndATwoFieldTemplateThatTheDirectoryShows()
        Dim main = ClinicTests.SignedInMain()
        ' The tag suffixes every name saved here, so the filtered lists below hold only this run's
        ' entries.
        Dim tag = Guid.NewGuid().ToString("N").Substring(0, 4)
        Dim seen As New List(Of String)
        Try
            Dim shown = Within(Of FrmLabTemplateMap)(AddressOf CType(GetType(FrmMain).GetProperty("BarHospitalLabDevice", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), DevExpress.XtraBars.BarItem).PerformClick,
                Sub(map)
                    ' Tube types (Advanced → tube types): a type without a name first, the screen's message.
                    Assert.Equal("", Within(Of FrmLabTubeTypes)(AddressOf CType(Member(map, "MenuTubeTypes"), ToolStripMenuItem).PerformClick,
                        Sub(tubes)
                            ' The first save, with no name typed, must return the screen's limit
                            ' message.
                            Assert.Contains("أدخل اسم الأنبوب بحد أقصى 100 حرف.", Click(tubes, "BtnSave"))
                            For Each tube In {({"EDTA " & tag, "Lavender"}), ({"Serum " & tag, "Red"})}
                                ' Each tube starts from BtnNew, so the second tube is saved as a
                                ' new entry rather than over the first.
                                Click(tubes, "BtnNew")
                                Field(tubes, "NameEditor").Text = tube(0)
                                Field(tubes, "ColorEditor").Text = tube(1)
                                Assert.Equal("", Click(tubes, "BtnSave"))
                            Next
                            ' Filtered by tag and sorted, so tube types from other runs and the
                            ' grid's own order don't matter.
                            Assert.Equal({"EDTA " & tag, "Serum " & tag}, Listed(Member(tubes, "View"), "TubeName").Where(Function(n) n.EndsWith(tag)).OrderBy(Function(n) n))
                        End Sub))
                    Assert.Equal("", Within(Of FrmLabReportGroups)(AddressOf CType(Member(map, "MenuReportGroups"), ToolStripMenuItem).PerformClick,
                        Sub(groups)
                            For Each group In {"Haematology " & tag, "Chemistry " & tag}
                                Click(groups, "BtnNew")
                                Field(groups, "NameEditor").Text = group
                                Assert.Equal("", Click(groups, "BtnSave"))
                            Next
                            ' Sorted, so Chemistry comes before Haematology whatever order the
                            ' grid uses.
                            Assert.Equal({"Chemistry " & tag, "Haematology " & tag}, Listed(Member(groups, "View"), "GroupName").Where(Function(n) n.EndsWith(tag)).OrderBy(Function(n) n))
                        End Sub))
                    ' A new template on a lab service, two numeric fields, the first tube type.
                    Click(map, "BtnNew")
                    ' A template is being started for the first service in the selector's data
                    ' source.
                    Field(map, "NameEditor").Text = "Blood count " & tag
                    Field(map, "TitleEditor").Text = "Complete blood count"
                    Dim services = CType(CType(Member(map, "ServiceSelector"), DevExpress.XtraEditors.SearchLookUpEdit).Properties.DataSource, DataTable)
                    Dim service = services.Rows(0)
                    CType(Member(map, "ServiceSelector"), DevExpress.XtraEditors.SearchLookUpEdit).EditValue = service("ItemID")
                    ' The quick add is pressed once with no field name, to capture the screen's
                    ' line before the two real fields are added.
                    Click(map, "BtnQuickAdd")
                    seen.Add(Field(map, "StatusLabel").Text)
                    For Each part In {({"Hemoglobin", "g/dL"}), ({"White cells", "10^3/uL"})}
                        Field(map, "QuickLabel").Text = part(0)
                        Field(map, "QuickUnit").Text = part(1)
                        Click(map, "BtnQuickAdd")
                    Next
                    Dim tubeTypes = CType(CType(Member(map, "TubeTypeSelector"), DevExpress.XtraEditors.LookUpEdit).Properties.DataSource, DataTable)
                    ' The tube type is found by this run's name. Single throws unless exactly one
                    ' row matches, and the tag makes that row unique.
                    CType(Member(map, "TubeTypeSelector"), DevExpress.XtraEditors.LookUpEdit).EditValue = tubeTypes.Select("TubeName='EDTA " & tag & "'").Single()("IDNumber")
                    ' The save's returned text and the status line are joined. With no box shown,
                    ' only the status remains.
                    seen.Add(Click(map, "BtnSave") & Field(map, "StatusLabel").Text)
                    Dim directory = CType(Member(map, "DirectoryView"), DevExpress.XtraGrid.Views.Grid.GridView)
                    ' The directory row is located by the service's ItemID, whose title, field
                    ' names and tube name are checked together.
                    Dim row = directory.LocateByValue("ItemID", service("ItemID"))
                    seen.Add(directory.GetRowCellValue(row, "TemplateTitle") & " | " & directory.GetRowCellValue(row, "FieldNames") & " | " & directory.GetRowCellValue(row, "TubeName"))
                End Sub)
            ' A field without a name first: the screen's line; the template saved on the service; the directory shows it.
            Assert.Equal({"اكتب اسم الحقل الجديد أولًا.", "حُفظ التحليل ورُبط بالخدمة. النتائج السابقة لم تتغير.", "Complete blood count | Hemoglobin White cells | EDTA " & tag}, seen)
        Finally
            SalesTests.Licence(Nothing)
        End Try
    End Sub

    ''' <summary>Opens the lab setup (BarHospitalLabDevice → FrmLabTemplateMap) and hands it to use.</summary>
    Private Shared Function LabSetup(main As FrmMain, use As Action(Of FrmLabTemplateMap)) As String
        ' Same opening as in the other lab tests: the non-public BarHospitalLabDevice bar item is
        ' pressed and its FrmLabTemplateMap handed to use.
        Return Within(Of FrmLabTemplateMap)(AddressOf CType(GetType(FrmMain).GetProperty("BarHospitalLabDevice", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(main), DevExpress.XtraBars.BarItem).PerformClick, use)
    End Function

    ''' <summary>The company's answer to one value.</summary>
    Private Shared Function Stored(sql As String, ParamArray values As Object()) As String
        ' Opens its own connection on Db for each call; Using closes and disposes both objects
        ' even when the command fails.
        Using connection As New SqlClient.SqlConnection(Db), command As New SqlClient.SqlCommand(sql, connection)
            For i = 0 To values.Length - 1
                ' Values bind to @p0, @p1 and so on, in the order given, so the SQL must name them
                ' that way.
                command.Parameters.AddWithValue("@p" & i, values(i))
            Next
            connection.Open()
            ' ExecuteScalar gives the first column of the first row. Convert.ToString turns no row
            ' or DBNull into "", and numbers into their text.
            Return Convert.ToString(command.ExecuteScalar())
        End Using
    End Function

    <Fact>
    Public Sub LabWorklistTubesARequestAndAsksBeforeSavingABloodCountOutsideItsRange()
        Dim main = ClinicTests.SignedInMain()
        ' The catalogue's complete blood count, whose adult white-cell range (3.4-9.6) the company is made with, in its lab.
        Dim item = Stored("SELECT TOP(1) m.ItemID FROM dbo.TblHospitalTemplateMap h JOIN dbo.TblLabServiceTemplateMap m ON m.TemplateID=h.TargetID AND ISNULL(m.Del,0)=0 WHERE h.EntityType=N'LabTemplate' AND h.SourceKey=@p0", "lab-r0009-v0-lab")
        ' The service's EiadaNo identifies its lab, and the department tree below is searched for
        ' that lab.
        Dim lab = CLng(Stored("SELECT EiadaNo FROM dbo.TblItem WHERE ItemID=@p0", CLng(item)))
        ' An adult patient: the ranges are for 18 and over.
        Dim patient As String
        Dim card = SalesTests.Open(Of FrmSick)(main, "BarHospitalSick")
        Try
            ' Zip pairs each name field with its value, so name_1 gets "Yusuf" and so on.
            For Each name In {"name_1", "name_2", "name_3", "name_4"}.Zip({"Yusuf", "Adel", "Omar", "Tajouri"}, Function(n, v) (n, v))
                Field(card, name.Item1).Text = name.Item2
            Next
            CType(Field(card, "Sex"), DevExpress.XtraEditors.ComboBoxEdit).SelectedIndex = 1
            CType(Field(card, "ChPrivate"), DevExpress.XtraEditors.CheckEdit).Checked = True
            ' A 1980 birth date keeps the patient in the adult range.
            CType(Field(card, "BirthDate"), DevExpress.XtraEditors.BaseEdit).EditValue = New Date(1980, 3, 14)
            Field(card, "Mobile").Text = "0929012345"
            Assert.Equal("", Click(card, "BtnSave"))
            patient = Field(card, "SickNo").Text
        Finally
            card.Close()
        End Try
        Dim seen As New List(Of String)
        Dim worklist = SalesTests.Open(Of FrmLabWorklist)(main, "BarHospitalLabResult")
        Try
            ClinicTests.Boxes(Sub() worklist.GetType().GetMethod("DepartmentKey", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(worklist, {Nothing, New KeyEventArgs(Keys.Enter)}),
                  Function(box)
                      If Not TypeOf box Is FrmMedicalDepartmentSearch Then Return False
                      Dim tree = CType(Member(box, "DepartmentTree"), DevExpress.XtraTreeList.TreeList)
                      ' Searches only the second level of the tree for the node whose DataRow tag
                      ' has this lab's EiadaNo. First throws if the lab is not there.
                      tree.FocusedNode = tree.Nodes.Cast(Of DevExpress.XtraTreeList.Nodes.TreeListNode)().SelectMany(Function(n) n.Nodes.Cast(Of DevExpress.XtraTreeList.Nodes.TreeListNode)()).First(Function(n) CLng(CType(n.Tag, DataRow)("EiadaNo")) = lab)
                      Click(box, "BtnSelect")
                      Return True
                  End Function)
            ' The lab's new request: a service invoice of the blood count, paid and saved.
            Click(worklist, "BtnNewRequest")
            ' BtnNewRequest leaves the service invoice open among the application's forms. Single
            ' throws unless exactly one FrmSickFatora is open.
            Dim bill = Application.OpenForms.OfType(Of FrmSickFatora)().Single()
            Dim number As String
            Try
                Field(bill, "SickNo").Text = patient
                ClinicTests.Key(bill, "SickNo_KeyDown")
                CType(Field(bill, "VisitFatra"), DevExpress.XtraEditors.ComboBoxEdit).SelectedIndex = 0
                ' The invoice gets the blood count service itself instead of the lookup's first
                ' row.
                CType(Member(bill, "QuickServiceLookup"), DevExpress.XtraEditors.LookUpEdit).EditValue = CLng(item)
                ClinicTests.Boxes(Sub() bill.GetType().GetMethod("AddQuickServiceFromEditor", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(bill, Nothing))
                Assert.Equal("", ClinicTests.Boxes(AddressOf CType(Field(bill, "BtnSave"), Button).PerformClick,
                                                      Function(box) TypeOf box Is FrmSadad AndAlso ClinicTests.Boxes(AddressOf CType(Field(box, "BtnOk"), Button).PerformClick) = ""))
                ' The invoice number is kept to find the request on the worklist after the
                ' refresh.
                number = Field(bill, "FatoraID").Text
            Finally
                bill.Close()
            End Try
            ' Refreshing makes the worklist reload and list the request just saved.
            Click(worklist, "BtnRefresh")
            Dim view = CType(Member(worklist, "View"), DevExpress.XtraGrid.Views.Grid.GridView)
            ' Refocuses the request's row by its FatoraID. It is run again after every window
            ' closes, and Single throws unless exactly one row has that number.
            Dim focus = Sub() view.FocusedRowHandle = Enumerable.Range(0, view.RowCount).Single(Function(r) CStr(view.GetRowCellValue(r, "FatoraID")) = number)
            focus()
            ' «أنابيب الطلب» → FrmLabSpecimenTubes: the blood count ticked, a new tube for it (its label's preview is closed).
            seen.Add(Within(Of FrmLabSpecimenTubes)(AddressOf CType(Field(worklist, "BtnTubes"), Button).PerformClick,
                Sub(tubes)
                    For Each row As DataRow In CType(CType(Member(tubes, "TestsGrid"), DevExpress.XtraGrid.GridControl).DataSource, DataTable).Rows
                        row("Selected") = True
                    Next
                    ' The rows were ticked in the table directly, so the non-public UpdateCommands
                    ' is called to recompute the window's commands before BtnNewTube is pressed.
                    tubes.GetType().GetMethod("UpdateCommands", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(tubes, Nothing)
                    Click(tubes, "BtnNewTube")
                    seen.Add(Field(tubes, "StatusLabel").Text)
                    ' Records how many tube rows the tubes grid lists after the new tube.
                    seen.Add(Listed(Member(tubes, "TubesView"), "SpecimenStatus").Count.ToString())
                End Sub))
            focus()
            ' Read after the tubes window closes and the row is refocused.
            seen.Add(view.GetRowCellDisplayText(view.FocusedRowHandle, "SpecimenStatus"))
            ' The results (BtnResult → FrmLabRequestEditor): white cells 25 asks first (answered No: not saved), then is saved.
            Dim asked = 0
            seen.Add(ClinicTests.Boxes(AddressOf CType(Field(worklist, "BtnResult"), Button).PerformClick,
                Function(box)
                    ' Claims only the first request editor. A window in Busy is claimed untouched,
                    ' and any other box is left to Boxes.
                    If Not TypeOf box Is FrmLabRequestEditor OrElse Busy.Contains(box) Then Return Busy.Contains(box)
                    Busy.Add(box)
                    Dim lines = CType(CType(Member(box, "GroupedView"), DevExpress.XtraGrid.Views.Grid.GridView).DataSource, DataTable)
                    ' The white-cell value is set in the editor's table, at 25, above the range
                    ' the expected message quotes.
                    lines.Select("FieldKey='WBC'").Single()("ValueText") = "25"
                    ' Saves twice: "No" to the out-of-range question must leave the request
                    ' unsaved, and "Yes" must save it.
                    For Each answer In {"No", "Yes"}
                        seen.Add(ClinicTests.Boxes(AddressOf CType(Field(box, "BtnSave"), Button).PerformClick,
                            Function(question)
                                If Busy.Contains(question) Then Return True
                                Dim reply = ClinicTests.All(question).OfType(Of Button)().FirstOrDefault(Function(b) b.Text = answer)
                                ' Boxes without the button of that caption are left to Boxes.
                                ' asked also stops any question after the second one from being
                                ' claimed.
                                If reply Is Nothing OrElse asked > 1 Then Return False
                                asked += 1
                                ' The question's text is gathered from its non-public string
                                ' fields and from every control's text, leaving out empty ones, so
                                ' the out-of-range list can be checked whichever of them holds it.
                                seen.Add(String.Join(" ", question.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic).Where(Function(f) f.FieldType Is GetType(String)).Select(Function(f) CStr(f.GetValue(question))).Concat(ClinicTests.All(question).Select(Function(c) c.Text)).Where(Function(t) t <> "")))
                                reply.PerformClick()
                                Return True
                            End Function) & " " & Field(box, "StatusLabel").Text)
                    Next
                    Dim wbc = CType(CType(Member(box, "GroupedView"), DevExpress.XtraGrid.Views.Grid.GridView).DataSource, DataTable).Select("FieldKey='WBC'").Single()
                    ' Reads the value back with its expected range from the editor's table after
                    ' the second save.
                    seen.Add(wbc("ValueText") & " (" & wbc("ExpectedText") & ")")
                    Busy.Remove(box)
                    ' Busy is cleared first, so the editor's own closing boxes reach Boxes.
                    ClinicTests.Boxes(AddressOf box.Close)
                    Return True
                End Function))
            focus()
            ' After the editor closes, the row's status and the worklist's status line show
            ' whether the request's results are complete.
            seen.Add(view.GetRowCellDisplayText(view.FocusedRowHandle, "Status") & " ¦ " & Field(worklist, "StatusLabel").Text)
        Finally
            worklist.Close()
            SalesTests.Licence(Nothing)
        End Try
        ' The tube registered and shown on the worklist; 25 asked about twice (No: not saved; Yes: saved), read back with
        ' its range; the request's results complete, waiting for approval.
        Dim asks = "القيم التالية خارج المدى المرجعي:" & Environment.NewLine & "• " & Stored("SELECT ItemName FROM dbo.TblItem WHERE ItemID=@p0", CLng(item)) & " — WBC: 25 10^3/uL   (المدى: 4.5-11.0)   مرتفع"
        ' Eleven entries are expected. The question's text, with the service name read from the
        ' database, must appear in both recorded questions: seen(4) for the "No" pass and seen(6)
        ' for the "Yes" pass.
        Assert.True(seen.Count = 11 AndAlso seen(0).StartsWith("الأنبوب ") AndAlso seen(4).Contains(asks) AndAlso seen(6).Contains(asks), String.Join(" | ", seen))
        ' Expected for the rest: the tube count, the tubes Within's "", the specimen status, the
        ' two save results, the value with its range, the result Within's "" and the final status
        ' line.
        Assert.Equal({"1", "", "مسجلة", " لم يُحفظ الطلب؛ راجع القيم الخارجة عن المدى ثم احفظ.", " حُفظت نتائج 1 تحليل في الطلب؛ صادق عليها للطباعة.", "25 (4.5-11.0)", "",
                      "تحت الإجراء ¦ اكتملت نتائج الطلب؛ افتح الطلب وصادق عليها (أو «إجراءات أخرى» ← «مصادقة الطلب») ثم اطبع."},
                     {seen(1), seen(2), seen(3), seen(5), seen(7), seen(8), seen(9), seen(10)})
    End Sub

    <Fact>
    Public Sub LabToLabRegistersACaseFromTheSendingLabThatItsCasesList()
        Dim main = ClinicTests.SignedInMain()
        Dim tag = Guid.NewGuid().ToString("N").Substring(0, 4)
        Dim source = "Al Shifa Lab " & tag, patient = "Huda Karim " & tag
        Dim seen As New List(Of String)
        ' The sending lab: a supplier account saved on the supplier card (behind the «الحسابات» licence too).
        SalesTests.Licence(Function(licence) If(licence = "إدارة المستشفيات" OrElse licence = "الحسابات", True, CType(Nothing, Boolean?)))
        ' Declared outside the Try, so the Finally can close it only when it was opened.
        Dim worklist As FrmLabWorklist = Nothing
        Try
            Dim card = SalesTests.AccountCard(main, "BarSupplier")
            Try
                Field(card, "TreeName").Text = source
                ' Waits until the account's TreeID is no longer "0" as the sign that the account
                ' was saved.
                SalesTests.Click(card, "SaveAccount", Function() Field(card, "TreeID").Text <> "0")
            Finally
                card.Close()
            End Try
            worklist = SalesTests.Open(Of FrmLabWorklist)(main, "BarHospitalLabResult")
            ' The lab department is chosen the same way as in the device-inbox test: first child
            ' of the first tree node.
            ClinicTests.Boxes(Sub() worklist.GetType().GetMethod("DepartmentKey", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(worklist, {Nothing, New KeyEventArgs(Keys.Enter)}),
                  Function(box)
                      If Not TypeOf box Is FrmMedicalDepartmentSearch Then Return False
                      Dim tree = CType(Member(box, "DepartmentTree"), DevExpress.XtraTreeList.TreeList)
                      tree.FocusedNode = tree.Nodes(0).Nodes(0)
                      Click(box, "BtnSelect")
                      Return True
                  End Function)
            ' «Lab to Lab» → FrmLabExternalRequest: saved without its source first (the screen's line); the source picked in
            ' the account search, the case named, one analysis added; saved, then listed under «الحالات المسجلة».
            seen.Add(Within(Of FrmLabExternalRequest)(AddressOf CType(Member(worklist, "BtnLabToLab"), DevExpress.XtraEditors.SimpleButton).PerformClick,
                Sub(external)
                    Dim status = Field(external, "StatusLabel")
                    ' Saved with no source picked, to capture the screen's line in seen(0).
                    seen.Add(Click(external, "BtnSaveNew") & status.Text)
                    ' ClinicTests' non-public static Picked is called by reflection with the
                    ' screen's PickSupplier as the action and the account name to pick.
                    GetType(ClinicTests).GetMethod("Picked", BindingFlags.Static Or BindingFlags.NonPublic).Invoke(Nothing, {CType(Sub() external.GetType().GetMethod("PickSupplier", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(external, Nothing), Action), source})
                    Field(external, "CaseEditor").Text = patient
                    Dim quick = CType(Member(external, "QuickLookup"), DevExpress.XtraEditors.LookUpEdit)
                    quick.EditValue = CType(quick.Properties.DataSource, DataTable).Rows(0)("ItemID")
                    external.GetType().GetMethod("AddTestFromEditor", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(external, Nothing)
                    ' The supplier box must end with " - " and the source name, as the final
                    ' assert checks.
                    seen.Add(Field(external, "SupplierEditor").Text)
                    ' (The account search's closing is let finish before the save.)
                    Application.DoEvents()
                    seen.Add(Click(external, "BtnSaveNew") & status.Text)
                    ' Checking ViewCasesButton shows the registered cases, whose table is read
                    ' below.
                    CType(Member(external, "ViewCasesButton"), DevExpress.XtraEditors.CheckButton).Checked = True
                    Dim cases = CType(CType(Member(external, "CasesGrid"), DevExpress.XtraGrid.GridControl).DataSource, DataTable)
                    ' Keeps rows where any column equals this run's patient and joins each kept
                    ' row's values with " ; ", so the asserts can look for the source and the
                    ' analyses count as whole values.
                    seen.Add(String.Join(" | ", cases.Rows.Cast(Of DataRow)().Where(Function(r) cases.Columns.Cast(Of DataColumn)().Any(Function(c) Convert.ToString(r(c)) = patient)).Select(Function(r) String.Join(" ; ", r.ItemArray.Select(Function(v) Convert.ToString(v))))))
                End Sub))
        Finally
            ' The null-conditional close covers a failure before the worklist was opened.
            worklist?.Close()
            SalesTests.Licence(Nothing)
        End Try
        ' No source: the screen's line; the case saved with its number and listed with its source and «0 من 1» analyses done.
        Assert.True(seen.Count = 5 AndAlso seen(1).EndsWith(" - " & source) AndAlso
                    Text.RegularExpressions.Regex.IsMatch(seen(2), "^سُجّلت الحالة رقم \d+ لـ «" & patient & "». اكتب الحالة التالية من المصدر نفسه.$") AndAlso
                    seen(3).Contains(" ; " & source & " ; ") AndAlso seen(3).Contains(" ; 0 من 1 ; "), String.Join(" ¦ ", seen))
        ' seen(4) is Within's own result for the Lab to Lab window, "" when nothing else showed.
        Assert.Equal({"اختر المصدر أولًا: المختبر أو المستشفى المرسل.", ""}, {seen(0), seen(4)})
    End Sub

    <Fact>
    Public Sub LabLabelSettingsSavedFromTheLabSetupReadBackWhenOpenedAgain()
        Dim main = ClinicTests.SignedInMain()
        ' The printer name gets a random suffix, so the read-back pass can match this run's value.
        Dim printer = "Zebra GK420t Lab " & Guid.NewGuid().ToString("N").Substring(0, 4)
        Dim seen As New List(Of String)
        Try
            ' Lab setup → Advanced → «إعدادات الملصقات»: a printer name too long first (the screen's message), then a
            ' printer not installed here with labels at reception saved; opened again it reads back, then is put back.
            seen.Add(LabSetup(main,
                Sub(map)
                    ' Four passes, each opening the settings window anew: too long, save, read
                    ' back and restore.
                    For Each pass In {"long", "save", "read", "restore"}
                        seen.Add(Within(Of FrmLabLabelSettings)(AddressOf CType(Member(map, "MenuLabelSettings"), ToolStripMenuItem).PerformClick,
                            Sub(settings)
                                Dim name = Field(settings, "PrinterEditor"), reception = CType(Member(settings, "ReceptionEditor"), DevExpress.XtraEditors.CheckEdit)
                                Select Case pass
                                    Case "long"
                                        ' 101 characters, one over the limit the screen's message
                                        ' names.
                                        name.Text = New String("P"c, 101)
                                        seen.Add(Click(settings, "BtnSave") & " ¦ " & Field(settings, "HintLabel").Text)
                                    Case "save"
                                        name.Text = printer
                                        reception.Checked = True
                                        ' The hint is read before saving, after the printer name
                                        ' is typed.
                                        seen.Add(Field(settings, "HintLabel").Text)
                                        seen.Add(Click(settings, "BtnSave"))
                                    Case "read"
                                        ' Read from a freshly opened window, so both values must
                                        ' have come from storage.
                                        seen.Add(name.Text & " " & reception.Checked)
                                    Case Else
                                        ' Restoring clears the name and the reception flag, so
                                        ' that later tests see the settings as before.
                                        name.Text = ""
                                        reception.Checked = False
                                        seen.Add(Click(settings, "BtnSave"))
                                End Select
                            End Sub))
                    Next
                End Sub))
            ' Reads the shared row (ProgGroupNo 0 or NULL). A NULL printer shows as "-" and a NULL
            ' flag as 0, so "- 0" is expected after the restore pass.
            seen.Add(Stored("SELECT ISNULL(LabLabelPrinter,N'-') + N' ' + CONVERT(nvarchar(5), ISNULL(LabLabelsAtReception,0)) FROM dbo.TblProgSetting WHERE ISNULL(ProgGroupNo,0)=0"))
        Finally
            SalesTests.Licence(Nothing)
        End Try
        ' Eleven entries are expected, and the too-long pass must have returned the length
        ' message.
        Assert.True(seen.Count = 11 AndAlso seen(0).Contains("اسم الطابعة أطول من 100 حرف."), String.Join(" | ", seen))
        ' After seen(0): the long pass's Within, the hint, the save, that Within, the read line,
        ' its Within, the restore save, its Within, the LabSetup result and the stored "- 0".
        Assert.Equal({"", "الطابعة غير مثبتة على هذا الجهاز: تُعرض الملصقات في معاينة هنا.", "", "", printer & " True", "", "", "", "", "- 0"}, seen.Skip(1))
    End Sub

    <Fact>
    Public Sub LabReferenceReviewShowsTheCalciumRangeTheCompanyIsMadeWithAndKeepsIt()
        Dim main = ClinicTests.SignedInMain()
        ' Calcium, total: a catalogue analysis whose reviewed ranges (mg/dL and mmol/L) the company is made with.
        Dim item = Stored("SELECT TOP(1) m.ItemID FROM dbo.TblHospitalTemplateMap h JOIN dbo.TblLabServiceTemplateMap m ON m.TemplateID=h.TargetID AND ISNULL(m.Del,0)=0 WHERE h.EntityType=N'LabTemplate' AND h.SourceKey=@p0", "lab-r0031-v0-lab")
        Dim seen As New List(Of String)
        Try
            seen.Add(LabSetup(main,
                Sub(map)
                    ' The service is chosen first, so the review and the reference menu both act
                    ' on this analysis.
                    CType(Member(map, "ServiceSelector"), DevExpress.XtraEditors.SearchLookUpEdit).EditValue = CLng(item)
                    ' Advanced → «مقترحات» → FrmLabReferenceReview: approving with nothing ticked, then the field that holds its range (the screen's messages).
                    seen.Add(Within(Of FrmLabReferenceReview)(AddressOf CType(Member(map, "MenuSuggestions"), ToolStripMenuItem).PerformClick,
                        Sub(review)
                            Dim rows = CType(CType(Member(review, "Grid"), DevExpress.XtraGrid.GridControl).DataSource, DataTable)
                            ' The status line is read before anything is done, and it must report
                            ' no suggestion ready.
                            seen.Add(Field(review, "StatusLabel").Text)
                            ' Approving with nothing ticked must return the screen's message.
                            seen.Add(Click(review, "BtnApprove"))
                            For Each row As DataRow In rows.Rows
                                ' Every row is ticked in the table directly, including the field
                                ' that already holds its range.
                                row("Selected") = True
                            Next
                            seen.Add(Click(review, "BtnApprove"))
                            ' Each field's label and status are joined, so the kept range shows up
                            ' as one line.
                            seen.Add(String.Join(", ", rows.Rows.Cast(Of DataRow)().Select(Function(r) r("FieldLabel") & ": " & r("Status"))))
                        End Sub))
                    ' Read back: Advanced → the field's reference lists the ranges it holds.
                    seen.Add(ClinicTests.Boxes(AddressOf CType(Member(map, "MenuReference"), ToolStripMenuItem).PerformClick, Function(box) Busy.Contains(box)))
                End Sub))
        Finally
            SalesTests.Licence(Nothing)
        End Try
        ' None ready for review (the range is there); approving nothing, then the field with its range, refused with the
        ' screen's messages; the field lists both ranges.
        Assert.True(seen.Count = 7 AndAlso seen(0).StartsWith("مقترحات قابلة للمراجعة: 0/1.") AndAlso
                    seen(5).Contains("8.8-10.3 (العمر من: 18 سنة، الوحدة: mg/dL)" & Environment.NewLine & "2.20-2.58 (العمر من: 18 سنة، الوحدة: mmol/L)"), String.Join(" | ", seen))
        ' Expected: the two refusals, the field's status line, the review's Within "" and the
        ' LabSetup "". seen(5), checked above, holds the reference text with both ranges.
        Assert.Equal({"حدد الحقول التي راجعت وحداتها ومجالاتها أولاً. المقترحات OK", "بعض الحقول المحددة تحتاج إعداداً يدوياً أو لها مرجع موجود؛ أزل تحديدها. المقترحات OK",
                      "Calcium, total: مجال موجود؛ لا يُستبدل", "", ""}, {seen(1), seen(2), seen(3), seen(4), seen(6)})
    End Sub

End Class
