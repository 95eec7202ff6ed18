Imports System.Reflection
Imports System.Windows.Forms
Imports TelvaBex

' The clinic's setup (departments, services, price lists, doctors' percentages) on the hospital company of
' ClinicJobTests (HospitalCompany), through its helpers (price class and doctor, doctor-department link, list pickers).
Public Class ClinicSetupJobTests
    Implements IClassFixture(Of HospitalCompany)

    Private Shared Function Click(form As Control, button As String) As String
        Return ClinicJobTests.Boxes(AddressOf CType(Field(form, button), Button).PerformClick)
    End Function

    Private Shared Function Listed(form As Control, column As String) As List(Of String)
        Dim grid = CType(Member(form, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
        Return Enumerable.Range(0, grid.RowCount).Select(Function(r) Convert.ToString(grid.GetRowCellValue(r, column)).Trim()).ToList()
    End Function

    <Fact>
    Public Sub DepartmentsScreenSavesANamedDepartmentAndListsIt()
        Dim main = ClinicJobTests.SignedInMain()
        Dim name = "Sleep clinic " & Guid.NewGuid().ToString("N").Substring(0, 4)
        Dim departments = SalesJobTests.Open(Of FrmEiada)(main, "BarHospitalEiada")
        Try
            CType(Field(departments, "EiadaTypeName"), DevExpress.XtraEditors.ComboBoxEdit).SelectedIndex = 0
            Dim type = Field(departments, "EiadaTypeName").Text
            Assert.Contains("الرجـاء إدخـال اسـم الـقـسـم أولاً", Click(departments, "BtnSave"))
            Field(departments, "EiadaTypeName").Text = type
            Field(departments, "EiadaName").Text = name
            Assert.Contains("تم حفظ القسم وحسابه بنجاح", Click(departments, "BtnSave"))
            ' «جديد» after the save lists every department again, the new one with its type.
            Dim names = Listed(departments, "EiadaName")
            Assert.Contains(name, names)
            Assert.Equal(type, Listed(departments, "EiadaTypeName")(names.IndexOf(name)))
        Finally
            departments.Close()
            SalesJobTests.Licence(Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub ServicesScreenSavesAPricedServiceInADepartmentAndListsIt()
        Dim main = ClinicJobTests.SignedInMain()
        Dim name = "Abdominal ultrasound " & Guid.NewGuid().ToString("N").Substring(0, 4)
        Dim services = SalesJobTests.Open(Of FrmExam)(main, "BarHospitalItem")
        Try
            Field(services, "ItemName").Text = name
            Assert.Contains("الرجـاء إخـتـيـار الـقـسـم أولاً", Click(services, "BtnSave"))
            ClinicJobTests.Picking(services, "EiadaTypeName_ButtonClick", Nothing)
            ClinicJobTests.Picking(services, "EiadaName_ButtonClick", Nothing)
            Assert.NotEqual("", Field(services, "EiadaName").Text)
            Field(services, "ItemName").Text = name
            Field(services, "ItemSar").Text = "85"
            Assert.Equal("", Click(services, "BtnSave"))
            ' The department's services, listed again after the save: the new one at its price.
            Dim names = Listed(services, "ItemName")
            Assert.Contains(name, names)
            Assert.Equal(85D, CDec(Listed(services, "ItemSar")(names.IndexOf(name))))
        Finally
            services.Close()
            SalesJobTests.Licence(Nothing)
        End Try
    End Sub
    <Fact>
    Public Sub DoctorsPriceListAndHisPercentageOnAServiceAreSavedAndReadBack()
        Dim main = ClinicJobTests.SignedInMain()
        Dim tag = Guid.NewGuid().ToString("N").Substring(0, 4)
        Dim doctor = "Dr. Samir Derma " & tag
        Try
            ClinicJobTests.PricedDoctor(main, doctor, "Dermatology", "Skin care " & tag, "35")
            Dim unit = ClinicJobTests.Linked(main, doctor)
            ' The doctors' price list (BarHospitalDoctorNisba): a new list, the department's first service at 120.
            Dim service As String
            Dim prices = SalesJobTests.Open(Of FrmPriceExam)(main, "BarHospitalDoctorNisba")
            Try
                Assert.Contains("الـرجـاء التـأكـد مـن إخـتيـار قـائـمـة الأسـعار أولاً", Click(prices, "BtnAssignDoctors"))
                Click(prices, "btn_allow_edit")
                Field(prices, "PriceExamName").Text = "Doctors list " & tag
                ClinicJobTests.Key(prices, "price_exam_name_KeyDown")
                ClinicJobTests.Picking(prices, "EiadaTypeName_ButtonClick", unit(0))
                ClinicJobTests.Picking(prices, "EiadaName_ButtonClick", unit(1))
                Dim list = CType(Member(prices, "GridView1"), DevExpress.XtraGrid.Views.Grid.GridView)
                service = CStr(list.GetRowCellValue(0, "ItemName"))
                list.SetRowCellValue(0, "ItemSar", "120.000")
                Assert.Equal("", Click(prices, "BtnSave"))
            Finally
                prices.Close()
            End Try
            ' Opened again, the list picked by its name shows the service at its price.
            prices = SalesJobTests.Open(Of FrmPriceExam)(main, "BarHospitalDoctorNisba")
            Try
                ClinicJobTests.Picking(prices, "price_exam_name_ButtonClick", "Doctors list " & tag)
                ClinicJobTests.Picking(prices, "EiadaTypeName_ButtonClick", unit(0))
                ClinicJobTests.Picking(prices, "EiadaName_ButtonClick", unit(1))
                Dim names = Listed(prices, "ItemName")
                Assert.Equal(120D, CDec(Listed(prices, "ItemSar")(names.IndexOf(service))))
            Finally
                prices.Close()
            End Try
            ' His percentage on that service (BarHospitalDoctorItemNisba): without a price class first, the screen's message.
            Dim shares = SalesJobTests.Open(Of FrmNisba)(main, "BarHospitalDoctorItemNisba")
            Try
                ClinicJobTests.Picking(shares, "EiadaTypeName_ButtonClick", unit(0))
                ClinicJobTests.Picking(shares, "EiadaName_ButtonClick", unit(1))
                ClinicJobTests.Picking(shares, "DocName_ButtonClick", doctor)
                ClinicJobTests.Picking(shares, "ItemName_ButtonClick", service)
                Field(shares, "alnisba").Text = "15"
                Assert.Contains("يـجـب إخـتيـار الـفـئـة الـسـعـريـة أولاً", Click(shares, "BtnSave"))
                ClinicJobTests.Picking(shares, "PriceName_ButtonClick", "Skin care " & tag)
                Assert.Equal("", Click(shares, "BtnSave"))
                Assert.Equal({service}, Listed(shares, "ItemName"))
                ' The service picked again reads his percentage back.
                ClinicJobTests.Picking(shares, "ItemName_ButtonClick", service)
                Assert.Equal("15 %", Field(shares, "alnisba").Text)
            Finally
                shares.Close()
            End Try
        Finally
            SalesJobTests.Licence(Nothing)
        End Try
    End Sub
End Class
