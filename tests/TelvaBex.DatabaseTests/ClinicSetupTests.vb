' Drives the clinic's setup screens end to end on the hospital company of this class's fixture.
' Each test signs in a main window and opens screens through their bar items. It fills controls by
' name, presses buttons or calls private handlers, and checks both the boxes a press raises and
' what the screen lists afterwards. The box answering, list picking, priced-doctor and
' doctor-department steps come from ClinicTests, so a test builds its doctors and departments
' first and then picks them in order: type, then department, then doctor or service. Random tags
' keep each run's names distinct, and every test that signs in calls SalesTests.Licence(Nothing)
' in its Finally.
Imports System.Reflection
Imports System.Windows.Forms
Imports TelvaBex

' The clinic's setup (departments, services, price lists, doctors' percentages) on the hospital company of
' ClinicTests (HospitalCompany), through its helpers (price class and doctor, doctor-department link, list pickers).
Public Class ClinicSetupTests
    Implements IClassFixture(Of HospitalCompany)

    ''' <summary>
    ''' Presses the named button inside ClinicTests.Boxes, so any box it raises is answered and its
    ''' text is returned. An empty string means the press showed no box, which is how the tests
    ''' assert a clean save.
    ''' </summary>
    Private Shared Function Click(form As Control, button As String) As String
        Return ClinicTests.Boxes(AddressOf CType(Field(form, button), Button).PerformClick)
    End Function

    ''' <summary>
    ''' Reads one column of the form's GridView1 for every row, in display order; Convert.ToString
    ''' turns DBNull into "" and each value is trimmed. Two calls on the same unchanged grid line up
    ''' row by row, so a test can find a name's index in one column and read the same row from
    ''' another.
    ''' </summary>
    Private Shared Function Listed(form As Control, column As String) As List(Of String)
        Dim grid = CType(Member(form, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
        Return Enumerable.Range(0, grid.RowCount).Select(Function(r) Convert.ToString(grid.GetRowCellValue(r, column)).Trim()).ToList()
    End Function

    ''' <summary>
    ''' The first save has a type but no name and must be refused with the screen's message. The
    ''' second uses a tagged name and must succeed, and the refreshed list must show that name with
    ''' the type chosen before.
    ''' </summary>
    <Fact>
    Public Sub DepartmentsScreenSavesANamedDepartmentAndListsIt()
        Dim main = ClinicTests.SignedInMain()
        ' Four hex characters of a new GUID keep the name unique, so Contains and IndexOf find
        ' this run's department and not an older one.
        Dim name = "Sleep clinic " & Guid.NewGuid().ToString("N").Substring(0, 4)
        Dim departments = SalesTests.Open(Of FrmEiada)(main, "BarHospitalEiada")
        Try
            ' Index 0 takes the first type the combo offers; its text is read back next, so the
            ' later comparison does not depend on which type that is.
            CType(Field(departments, "EiadaTypeName"), DevExpress.XtraEditors.ComboBoxEdit).SelectedIndex = 0
            Dim type = Field(departments, "EiadaTypeName").Text
            Assert.Contains("الرجـاء إدخـال اسـم الـقـسـم أولاً", Click(departments, "BtnSave"))
            ' The type is set again from the value read before the refused save, so the type
            ' stored and the type compared in the list are the same text.
            Field(departments, "EiadaTypeName").Text = type
            Field(departments, "EiadaName").Text = name
            Assert.Contains("تم حفظ القسم وحسابه بنجاح", Click(departments, "BtnSave"))
            ' «جديد» after the save lists every department again, the new one with its type.
            Dim names = Listed(departments, "EiadaName")
            Assert.Contains(name, names)
            ' The same row index serves both columns: with the name at index 2, the type is read
            ' from row 2 of the type column.
            Assert.Equal(type, Listed(departments, "EiadaTypeName")(names.IndexOf(name)))
        Finally
            departments.Close()
            SalesTests.Licence(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' The database is made to refuse the department's delete through a CHECK constraint added
    ''' after the save. The screen must then report the failure and leave the department's account
    ''' unhidden.
    ''' </summary>
    <Fact>
    Public Sub DepartmentsScreenKeepsTheDepartmentsAccountWhenItsDeleteFails()
        Dim main = ClinicTests.SignedInMain()
        Dim name = "Kept ward " & Guid.NewGuid().ToString("N").Substring(0, 4)
        ' ruled records whether the constraint was added, so the Finally drops it only when it
        ' exists; a failure before the ALTER leaves nothing to drop.
        Dim departments = SalesTests.Open(Of FrmEiada)(main, "BarHospitalEiada"), ruled = False
        Try
            CType(Field(departments, "EiadaTypeName"), DevExpress.XtraEditors.ComboBoxEdit).SelectedIndex = 0
            Field(departments, "EiadaName").Text = name
            Assert.Contains("تم حفظ القسم وحسابه بنجاح", Click(departments, "BtnSave"))
            ' The department's account id is read while the row is still plain; the last assertion
            ' checks this account in TblTree.
            Dim tree = SalesTests.Scalar("SELECT TreeID FROM dbo.TblEiada WHERE EiadaName=@p0", name)
            ' The database refuses the department's delete (a rule on its table).
            SalesTests.Scalar("ALTER TABLE dbo.TblEiada ADD CONSTRAINT CK_TblEiada_KeptWard CHECK (ISNULL(Del,0)=0 OR EiadaName NOT LIKE N'Kept ward %')")
            ruled = True
            ' The department opened from the list and deleted (confirmed): the failure is shown, its account stays shown.
            Dim list = CType(Member(departments, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
            ' Focus goes to the row holding the tagged name before the double-click handler runs;
            ' the next assertion checks that this department is the one loaded.
            list.FocusedRowHandle = Listed(departments, "EiadaName").IndexOf(name)
            ' The private handler is called through reflection with a Nothing sender and empty
            ' event args.
            departments.GetType().GetMethod("GridView_DoubleClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(departments, {Nothing, EventArgs.Empty})
            Assert.Equal(name, Field(departments, "EiadaName").Text)
            ' Boxes answers the delete's confirmation with Yes, and the failure message is then
            ' expected among the returned texts.
            Assert.Contains("تعذر تأكيد نتيجة العملية", Click(departments, "BtnDelete"))
            ' ISNULL maps a NULL HideTree to 0, so CBool gives False both for a row never hidden
            ' and for one marked visible.
            Assert.False(CBool(SalesTests.Scalar("SELECT ISNULL(HideTree,0) FROM dbo.TblTree WHERE TreeID=@p0", tree)))
        Finally
            ' The constraint is dropped before the form closes, so later tests work on TblEiada
            ' without the rule.
            If ruled Then SalesTests.Scalar("ALTER TABLE dbo.TblEiada DROP CONSTRAINT CK_TblEiada_KeptWard")
            departments.Close()
            SalesTests.Licence(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' A name without a department must be refused. After the first type and the first department
    ''' are picked, a priced save must show no box, and the refreshed list must carry the service at
    ''' 85.
    ''' </summary>
    <Fact>
    Public Sub ServicesScreenSavesAPricedServiceInADepartmentAndListsIt()
        Dim main = ClinicTests.SignedInMain()
        Dim name = "Abdominal ultrasound " & Guid.NewGuid().ToString("N").Substring(0, 4)
        Dim services = SalesTests.Open(Of FrmExam)(main, "BarHospitalItem")
        Try
            Field(services, "ItemName").Text = name
            Assert.Contains("الرجـاء إخـتـيـار الـقـسـم أولاً", Click(services, "BtnSave"))
            ' Passing Nothing as the text makes Picking take the first row of each picker.
            ClinicTests.Picking(services, "EiadaTypeName_ButtonClick", Nothing)
            ClinicTests.Picking(services, "EiadaName_ButtonClick", Nothing)
            Assert.NotEqual("", Field(services, "EiadaName").Text)
            ' The tagged name is typed again after the pickers, so the saved name is this run's
            ' name whatever the pickers did to the field.
            Field(services, "ItemName").Text = name
            Field(services, "ItemSar").Text = "85"
            Assert.Equal("", Click(services, "BtnSave"))
            ' The department's services, listed again after the save: the new one at its price.
            Dim names = Listed(services, "ItemName")
            Assert.Contains(name, names)
            ' CDec parses the listed text, so a cell showing "85.000" or "85" compares equal to
            ' 85.
            Assert.Equal(85D, CDec(Listed(services, "ItemSar")(names.IndexOf(name))))
        Finally
            services.Close()
            SalesTests.Licence(Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Builds a priced doctor linked to a department and prices the department's first service on a
    ''' new doctors' list. The price is read back after the list is reopened by name. His percentage
    ''' on that service is then saved and read back.
    ''' </summary>
    <Fact>
    Public Sub DoctorsPriceListAndHisPercentageOnAServiceAreSavedAndReadBack()
        Dim main = ClinicTests.SignedInMain()
        Dim tag = Guid.NewGuid().ToString("N").Substring(0, 4)
        Dim doctor = "Dr. Samir Derma " & tag
        Try
            ' The increase "35" differs from other callers' increases, because PricedDoctor's
            ' class save is refused when an increase repeats.
            ClinicTests.PricedDoctor(main, doctor, "Dermatology", "Skin care " & tag, "35")
            ' Type and department are left to each picker's first row; unit keeps their names for
            ' the screens that follow.
            Dim unit = ClinicTests.Linked(main, doctor)
            ' The doctors' price list (BarHospitalDoctorNisba): a new list, the department's first service at 120.
            Dim service As String
            Dim prices = SalesTests.Open(Of FrmPriceExam)(main, "BarHospitalDoctorNisba")
            Try
                ' Assigning doctors before any list exists must be refused with the screen's
                ' message.
                Assert.Contains("الـرجـاء التـأكـد مـن إخـتيـار قـائـمـة الأسـعار أولاً", Click(prices, "BtnAssignDoctors"))
                Click(prices, "btn_allow_edit")
                Field(prices, "PriceExamName").Text = "Doctors list " & tag
                ' The name is typed once editing is allowed, and Enter is sent through the key
                ' handler to take it as the list's name.
                ClinicTests.Key(prices, "price_exam_name_KeyDown")
                ClinicTests.Picking(prices, "EiadaTypeName_ButtonClick", unit(0))
                ClinicTests.Picking(prices, "EiadaName_ButtonClick", unit(1))
                Dim list = CType(Member(prices, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                ' The service in row 0 is kept by name, so the later screens find the same service
                ' by its text.
                service = CStr(list.GetRowCellValue(0, "ItemName"))
                ' The price goes in as the text "120.000"; the read-back compares it as the
                ' decimal 120.
                list.SetRowCellValue(0, "ItemSar", "120.000")
                Assert.Equal("", Click(prices, "BtnSave"))
            Finally
                prices.Close()
            End Try
            ' Opened again, the list picked by its name shows the service at its price.
            prices = SalesTests.Open(Of FrmPriceExam)(main, "BarHospitalDoctorNisba")
            Try
                ' The list is found by its tagged name before the type and department refill the
                ' grid.
                ClinicTests.Picking(prices, "price_exam_name_ButtonClick", "Doctors list " & tag)
                ClinicTests.Picking(prices, "EiadaTypeName_ButtonClick", unit(0))
                ClinicTests.Picking(prices, "EiadaName_ButtonClick", unit(1))
                Dim names = Listed(prices, "ItemName")
                ' IndexOf over the service column gives the row, and the price at that index must
                ' parse to 120.
                Assert.Equal(120D, CDec(Listed(prices, "ItemSar")(names.IndexOf(service))))
            Finally
                prices.Close()
            End Try
            ' His percentage on that service (BarHospitalDoctorItemNisba): without a price class first, the screen's message.
            Dim shares = SalesTests.Open(Of FrmNisba)(main, "BarHospitalDoctorItemNisba")
            Try
                ClinicTests.Picking(shares, "EiadaTypeName_ButtonClick", unit(0))
                ClinicTests.Picking(shares, "EiadaName_ButtonClick", unit(1))
                ClinicTests.Picking(shares, "DocName_ButtonClick", doctor)
                ClinicTests.Picking(shares, "ItemName_ButtonClick", service)
                Field(shares, "alnisba").Text = "15"
                ' Everything except the price class is set, so the refusal comes from the missing
                ' class alone.
                Assert.Contains("يـجـب إخـتيـار الـفـئـة الـسـعـريـة أولاً", Click(shares, "BtnSave"))
                ClinicTests.Picking(shares, "PriceName_ButtonClick", "Skin care " & tag)
                Assert.Equal("", Click(shares, "BtnSave"))
                ' Exactly one line, this service, since this doctor has no other percentage saved.
                Assert.Equal({service}, Listed(shares, "ItemName"))
                ' The service picked again reads his percentage back.
                ClinicTests.Picking(shares, "ItemName_ButtonClick", service)
                ' The field reads back formatted as "15 %", not as the "15" typed.
                Assert.Equal("15 %", Field(shares, "alnisba").Text)
            Finally
                shares.Close()
            End Try
        Finally
            SalesTests.Licence(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' His percentage is 15 % on one service and 20 % on his card, and the invoice bills that
    ''' service at 200 and another at 100. His share must be 0.15 × 200 + 0.20 × 100 = 30 + 20 = 50,
    ''' the department's 300 − 50 = 250, and the investor field 0.
    ''' </summary>
    <Fact>
    Public Sub ServiceInvoiceTakesTheDoctorsShareFromHisPercentageOnTheServiceElseFromHisCard()
        Dim main = ClinicTests.SignedInMain()
        Dim tag = Guid.NewGuid().ToString("N").Substring(0, 4)
        Dim doctor = "Dr. Walid Share " & tag
        Try
            Dim patient = ClinicTests.Registered(main, {"Sara", "Omar", "Ali", "Kikli"}, "0925551234")
            ' The optional "20" goes on the card as his general percentage; "65" is this caller's
            ' own increase.
            ClinicTests.PricedDoctor(main, doctor, "Orthopedics", "Shares " & tag, "65", "20")
            Dim unit = ClinicTests.Linked(main, doctor)
            ' His percentage on the department's first service (BarHospitalDoctorItemNisba): 15 %; his card carries 20 %.
            Dim service As String
            Dim shares = SalesTests.Open(Of FrmNisba)(main, "BarHospitalDoctorItemNisba")
            Try
                ClinicTests.Picking(shares, "EiadaTypeName_ButtonClick", unit(0))
                ClinicTests.Picking(shares, "EiadaName_ButtonClick", unit(1))
                ClinicTests.Picking(shares, "DocName_ButtonClick", doctor)
                ' A Nothing text picks the first service. Its name is then read from the field and
                ' trimmed, so the quick-list match below compares like with like.
                ClinicTests.Picking(shares, "ItemName_ButtonClick", Nothing)
                ClinicTests.Picking(shares, "PriceName_ButtonClick", "Shares " & tag)
                service = Field(shares, "ItemName").Text.Trim()
                Field(shares, "alnisba").Text = "15"
                Assert.Equal("", Click(shares, "BtnSave"))
            Finally
                shares.Close()
            End Try
            ' The service invoice (BarHospitalKhedma): that service at 200 and another at 100 from the department's quick list.
            Dim bill = SalesTests.Open(Of FrmSickFatora)(main, "BarHospitalKhedma")
            Try
                Field(bill, "SickNo").Text = patient
                ClinicTests.Key(bill, "SickNo_KeyDown")
                CType(Field(bill, "VisitFatra"), DevExpress.XtraEditors.ComboBoxEdit).SelectedIndex = 0
                ClinicTests.Picking(bill, "EiadaTypeName_ButtonClick", unit(0))
                ClinicTests.Picking(bill, "EiadaName_ButtonClick", unit(1))
                ClinicTests.Picking(bill, "DocName_ButtonClick", doctor)
                Dim quick = CType(Member(bill, "QuickServiceLookup"), DevExpress.XtraEditors.LookUpEdit)
                ' The quick lookup's DataSource is a DataTable of the department's services, and
                ' its rows are searched directly rather than through the drop-down.
                Dim items = CType(quick.Properties.DataSource, DataTable).Rows.Cast(Of DataRow)()
                ' The first item is the service carrying the 15 % percentage, the second the first
                ' service that is not it. First throws if the department has only one service.
                For Each item In {items.First(Function(r) Convert.ToString(r("ItemName")).Trim() = service), items.First(Function(r) Convert.ToString(r("ItemName")).Trim() <> service)}
                    quick.EditValue = item("ItemID")
                    ' EditValue selects the row, and the private AddQuickServiceFromEditor then
                    ' adds it as an invoice line, with Boxes answering any box it raises.
                    ClinicTests.Boxes(Sub() bill.GetType().GetMethod("AddQuickServiceFromEditor", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(bill, Nothing))
                Next
                Dim lines = CType(Member(bill, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                ' Prices are set once both lines exist; row 0 is the percentage service, as the
                ' next assertion confirms.
                lines.SetRowCellValue(0, "ItemSar", 200D)
                lines.SetRowCellValue(1, "ItemSar", 100D)
                ' His share: 15 % of 200 and his card's 20 % of 100.
                Assert.Equal(service, Convert.ToString(lines.GetRowCellValue(0, "ItemName")).Trim())
                ' The department keeps the rest (250) and no investor shares in it.
                Assert.Equal({"50.000", "250.000", "0.000"}, {"all_doc_sar", "all_eiada_sar", "all_mostatmer_sar"}.Select(Function(n) Field(bill, n).Text))
            Finally
                bill.Close()
            End Try
        Finally
            SalesTests.Licence(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' The visit receipt is an FrmSickFatora opened from its own bar item. It must keep the service
    ''' search disabled and refuse the consultation button before a doctor is chosen. With the
    ''' doctor chosen, it must add exactly one consultation line and save it through the payment
    ''' screen.
    ''' </summary>
    <Fact>
    Public Sub VisitReceiptTakesTheDoctorsConsultationAsItsOneLineAndIsSaved()
        Dim main = ClinicTests.SignedInMain()
        Dim tag = Guid.NewGuid().ToString("N").Substring(0, 4)
        Dim doctor = "Dr. Laila Visit " & tag
        Try
            Dim patient = ClinicTests.Registered(main, {"Nour", "Adel", "Sami", "Warfalli"}, "0921112233")
            ' "45" is this caller's own price-class increase.
            ClinicTests.PricedDoctor(main, doctor, "Pediatrics", "Visits " & tag, "45")
            ' The link takes the department's consultation (its service marked «كشف»).
            Dim unit = ClinicTests.Linked(main, doctor)
            ' The visit receipt (BarHospitalEsalSick): the service invoice with its service and item search shut.
            Dim receipt = SalesTests.Open(Of FrmSickFatora)(main, "BarHospitalEsalSick")
            Try
                Assert.False(Field(receipt, "btn_search_khedma").Enabled)
                Field(receipt, "SickNo").Text = patient
                ClinicTests.Key(receipt, "SickNo_KeyDown")
                CType(Field(receipt, "VisitFatra"), DevExpress.XtraEditors.ComboBoxEdit).SelectedIndex = 0
                ClinicTests.Picking(receipt, "EiadaTypeName_ButtonClick", unit(0))
                ClinicTests.Picking(receipt, "EiadaName_ButtonClick", unit(1))
                ' «كشف» before the doctor is chosen finds no consultation: the screen's message.
                Assert.Contains("تحتوي المجموعة المختارة على خدمة غير صالحة", Click(receipt, "btn_kashf"))
                ClinicTests.Picking(receipt, "DocName_ButtonClick", doctor)
                ' With the doctor chosen, the same button raises no box.
                Assert.Equal("", Click(receipt, "btn_kashf"))
                Dim lines = CType(Member(receipt, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                Assert.Equal(1, lines.RowCount)
                Assert.StartsWith("كشف", Convert.ToString(lines.GetRowCellValue(0, "ItemName")).Trim())
                ' The pick claims the payment screen only when pressing its BtnOk raises no box.
                ' Otherwise the outer Boxes records and answers FrmSadad itself, and the
                ' empty-string assertion fails with that text.
                Assert.Equal("", ClinicTests.Boxes(AddressOf CType(Field(receipt, "BtnSave"), Button).PerformClick,
                                                      Function(box) TypeOf box Is FrmSadad AndAlso ClinicTests.Boxes(AddressOf CType(Field(box, "BtnOk"), Button).PerformClick) = ""))
                ' The "0" prefix turns an empty invoice number into 0, so an unsaved receipt fails
                ' the assertion instead of making CDec throw.
                Assert.NotEqual(0D, CDec("0" & Field(receipt, "FatoraID").Text))
            Finally
                receipt.Close()
            End Try
        Finally
            SalesTests.Licence(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' After a consultation line, the follow-up button must be refused with the same message when
    ''' the department has no follow-up service. The grid must still hold only the consultation
    ''' line.
    ''' </summary>
    <Fact>
    Public Sub VisitReceiptKeepsItsConsultationLineWhenTheFollowUpFindsNoService()
        Dim main = ClinicTests.SignedInMain()
        Dim tag = Guid.NewGuid().ToString("N").Substring(0, 4)
        Dim doctor = "Dr. Samia Visit " & tag
        Try
            Dim patient = ClinicTests.Registered(main, {"Hana", "Tarek", "Fathi", "Misrati"}, "0926667777")
            ' "75" is this caller's own increase.
            ClinicTests.PricedDoctor(main, doctor, "Pediatrics", "Follow-ups " & tag, "75")
            Dim unit = ClinicTests.Linked(main, doctor)
            Dim receipt = SalesTests.Open(Of FrmSickFatora)(main, "BarHospitalEsalSick")
            Try
                Field(receipt, "SickNo").Text = patient
                ClinicTests.Key(receipt, "SickNo_KeyDown")
                CType(Field(receipt, "VisitFatra"), DevExpress.XtraEditors.ComboBoxEdit).SelectedIndex = 0
                ClinicTests.Picking(receipt, "EiadaTypeName_ButtonClick", unit(0))
                ClinicTests.Picking(receipt, "EiadaName_ButtonClick", unit(1))
                ClinicTests.Picking(receipt, "DocName_ButtonClick", doctor)
                Assert.Equal("", Click(receipt, "btn_kashf"))
                ' «مراجعة» finds no follow-up service in the department: the batch is refused and the consultation stays.
                Assert.Contains("تحتوي المجموعة المختارة على خدمة غير صالحة", Click(receipt, "btn_morajaa"))
                Dim lines = CType(Member(receipt, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                Assert.Equal(1, lines.RowCount)
                Assert.StartsWith("كشف", Convert.ToString(lines.GetRowCellValue(0, "ItemName")).Trim())
            Finally
                receipt.Close()
            End Try
        Finally
            SalesTests.Licence(Nothing)
        End Try
    End Sub

    ''' <summary>Runs act, which opens a window of type T as a dialog, and hands it to use before it is closed.</summary>
    Private Shared Function Within(Of T As Form)(act As Action, use As Action(Of T)) As String
        ' busy holds the one window handed to use. Once it is set, a second window of type T is
        ' answered like any other box.
        Dim busy As Form = Nothing
        Return ClinicTests.Boxes(act, Function(box)
                                             ' Boxes' timer keeps ticking while use runs its own
                                             ' nested Boxes calls, so this window returns to the
                                             ' pick repeatedly; True leaves it untouched.
                                             If box Is busy Then Return True
                                             If Not TypeOf box Is T OrElse busy IsNot Nothing Then Return False
                                             busy = box
                                             Try
                                                 use(CType(box, T))
                                             Finally
                                                 ' The window is closed inside Boxes, so a box raised
                                                 ' on close is answered; the pick keeps that inner
                                                 ' Boxes away from the window itself.
                                                 ClinicTests.Boxes(AddressOf box.Close, Function(other) other Is box)
                                             End Try
                                             Return True
                                         End Function)
    End Function

    ''' <summary>
    ''' Before a department is chosen, the doctor card must refuse the specialty forms. Its
    ''' workspace must then open on the card's department with an empty status and a visible service
    ''' inbox. The specialty settings must save the Pediatrics form ticked and show it ticked when
    ''' reopened.
    ''' </summary>
    <Fact>
    Public Sub DoctorsClinicOpensItsDepartmentsWorkspaceAndSavesTheDepartmentsSpecialtyForms()
        Dim main = ClinicTests.SignedInMain()
        Dim doctor = "Dr. Rami Module " & Guid.NewGuid().ToString("N").Substring(0, 4)
        Try
            ' The price class is named with the doctor's four-character tag, so it stays unique
            ' per run.
            ClinicTests.PricedDoctor(main, doctor, "Pediatrics", "Children " & doctor.Substring(doctor.Length - 4), "55")
            Dim unit = ClinicTests.Linked(main, doctor)
            Dim card = SalesTests.Open(Of FrmDoctorCard)(main, "BarHospitalDoctorCard")
            Try
                ' The specialty forms before a department is chosen: the card's message.
                Assert.Contains("اختر القسم أولاً.", ClinicTests.Boxes(AddressOf CType(Member(card, "MenuMedicalModules"), DevExpress.XtraBars.BarItem).PerformClick))
                ' Only the department and the doctor are picked on the card, no type.
                ClinicTests.Picking(card, "EiadaName_ButtonClick", unit(1))
                ClinicTests.Picking(card, "DocName_ButtonClick", doctor)
                ' The department's workspace opens on the card's department with its service inbox.
                Dim seen As New List(Of String)
                ' The workspace's department selector, status label and service-inbox visibility
                ' are recorded in one entry while the window is open.
                Within(Of FrmMedicalDepartmentWorkspace)(AddressOf CType(Member(card, "BtnDepartmentWorkspace"), Button).PerformClick,
                    Sub(workspace) seen.Add(CType(Member(workspace, "DepartmentSelector"), Control).Text & "|" & CType(Member(workspace, "StatusLabel"), Control).Text & "|" & CType(Member(workspace, "ServiceInbox"), Control).Visible))
                ' Its specialty forms (the settings menu's «ربط القسم بالنماذج الطبية»): the children's form ticked and saved, then read back in the window opened again.
                For Each pass In {True, False}
                    Within(Of FrmMedicalSpecialtySettings)(AddressOf CType(Member(card, "MenuMedicalModules"), DevExpress.XtraBars.BarItem).PerformClick,
                        Sub(settings)
                            Dim modules = CType(Member(settings, "ModuleList"), DevExpress.XtraEditors.CheckedListBoxControl)
                            ' The item whose Value is "Pediatrics" is the specialty the doctor was
                            ' saved with; First throws if no such module is listed.
                            Dim children = Enumerable.Range(0, modules.Items.Count).First(Function(i) CStr(CType(modules.Items(i), DevExpress.XtraEditors.Controls.ListBoxItem).Value) = "Pediatrics")
                            If pass Then
                                modules.SetItemChecked(children, True)
                                ClinicTests.Boxes(AddressOf CType(Member(settings, "BtnSave"), Button).PerformClick)
                            End If
                            seen.Add(modules.GetItemChecked(children) & "|" & CType(Member(settings, "ClinicLabel"), Control).Text)
                        End Sub)
                Next
                ' The expected entries are the department name, an empty status and a visible
                ' inbox. Both settings reads show the tick kept and the clinic label up to its
                ' number marker.
                Assert.Equal({unit(1) & "||True", "True|القسم: " & unit(1) & "   |   رقمه: ", "True|القسم: " & unit(1) & "   |   رقمه: "},
                             seen.Select(Function(s) If(s.Contains("رقمه: "), s.Substring(0, s.IndexOf("رقمه: ") + 6), s)))
            Finally
                card.Close()
            End Try
        Finally
            SalesTests.Licence(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' A checked picker given two ticked rows must still return both after its find filter hides
    ''' one and Enter confirms the pick.
    ''' </summary>
    <Fact>
    Public Sub CheckedPickerKeepsTickedRowsThatItsFilterHides()
        ' No main window is made here; the picker is built and shown directly after the signed-in
        ' company is ensured.
        SignedInCompany.Ensure()
        ' The query yields rows 1 and 2, and Rows marks both as ticked, as decimals, before the
        ' window shows.
        Using picker As New FrmSearchChecked With {.Query = "SELECT 1 AS no, N'alpha' AS name UNION ALL SELECT 2 AS no, N'beta' AS name", .Rows = New ArrayList From {1D, 2D}}
            picker.Show()
            ' Both rows come up ticked; the find text then hides «alpha», and Enter takes the pick.
            CType(Member(picker, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView).ApplyFindFilter("beta")
            ' The private key handler is called with Nothing for both arguments, the same way
            ' ClinicTests.Picked confirms a pick.
            picker.GetType().GetMethod("GridView1_KeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(picker, {Nothing, Nothing})
            ' Both sides are sorted decimals, so the order the picker returns its rows in does not
            ' matter.
            Assert.Equal({1D, 2D}, picker.Rows.Cast(Of Object)().Select(Function(x) CDec(x)).OrderBy(Function(x) x))
        End Using
    End Sub
End Class
